' Text box that takes its fore and back colours from the workspace window style. It recolours
' itself at construction, on OnStyleChange, and when Enabled or ReadOnly changes. A disabled or
' read-only box uses the read-only back colour.
Imports ProTrader.workspace

Namespace Controls
Public Class PTStylableTextBox
    Inherits TextBox

    Public Sub New()
        Me.UpdateStyle()
        AddHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
    End Sub


    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            RemoveHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        UpdateStyle()
        MyBase.OnEnabledChanged(e)
    End Sub

    Protected Overrides Sub OnReadOnlyChanged(e As EventArgs)
        UpdateStyle()
        MyBase.OnReadOnlyChanged(e)
    End Sub

    ''' <summary>
    ''' The style is re-read from the workspace on every call, so the box tracks the current theme.
    ''' </summary>
    Private Sub UpdateStyle()
        Dim winStyle As PTWindowStyle = Main.Main.workspace.styles.window
        Me.ForeColor = winStyle.textBoxFont.foreColor.ToColor()
        Me.BackColor = If(Me.ReadOnly OrElse Not Enabled, winStyle.textBoxReadOnlyBackColor, winStyle.textBoxBackColor).ToColor()
        winStyle = Nothing
    End Sub
End Class
End Namespace
