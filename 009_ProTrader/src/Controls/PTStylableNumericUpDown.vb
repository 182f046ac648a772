' Numeric spinner that follows the workspace window style. It recolours itself at construction, on
' each workspace OnStyleChange event, and whenever Enabled or ReadOnly changes. Disabled or
' read-only spinners take the read-only back colour. The border is painted by hand in BorderColor
' after the base window procedure, and Dispose detaches the style handler.
Imports System.Windows.Forms
Imports ProTrader.workspace

Namespace Controls
Public Class PTStylableNumericUpDown
    Inherits NumericUpDown

    Public Sub New()
        Me.UpdateStyle()
        AddHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
    End Sub

    Public Property BorderColor() As Color

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            RemoveHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
        UpdateStyle()
        MyBase.OnEnabledChanged(e)
    End Sub

    ''' <summary>
    ''' Shadows rather than overrides, so setting ReadOnly through a NumericUpDown-typed reference
    ''' skips the restyle.
    ''' </summary>
    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return MyBase.ReadOnly
        End Get
        Set(value As Boolean)
            MyBase.ReadOnly = value
            UpdateStyle()
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        ' After the base processing of message 15, a one-pixel frame is drawn over the client
        ' edge.
        If m.Msg = 15 Then
            Using g = Me.CreateGraphics()
                Using pen = New Pen(Me.BorderColor)
                    ' Subtracting one keeps the right and bottom lines inside the area; at 100×20
                    ' the rectangle spans (0,0) to (99,19).
                    g.DrawRectangle(pen, 0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
                End Using
            End Using
        End If
    End Sub


    Private Sub UpdateStyle()
        Dim winStyle As PTWindowStyle = Main.Main.workspace.styles.window
        Me.ForeColor = winStyle.textBoxFont.foreColor.ToColor()
        Me.BackColor = If(Me.ReadOnly OrElse Not Enabled, winStyle.textBoxReadOnlyBackColor, winStyle.textBoxBackColor).ToColor()
        Me.BorderColor = winStyle.controlBorderColor.ToColor()
        winStyle = Nothing
    End Sub
End Class
End Namespace
