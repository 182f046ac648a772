Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PTDateTimePicker
	Inherits Telerik.WinControls.UI.RadDateTimePicker

	Private components As System.ComponentModel.IContainer

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If components IsNot Nothing Then
					components.Dispose()
				End If
				If ProTrader.Main.Main.workspace IsNot Nothing Then
					RemoveHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub

End Class
End Namespace
