Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports System.ComponentModel

Namespace Controls
Partial Class PTGridDE
	Inherits PTGridControl

	Private components As IContainer

#Region "IDisposable Members"

	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso Not components Is Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

#End Region

#Region "Component Designer Generated Code"

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		components = New Container()
	End Sub

#End Region

End Class
End Namespace
