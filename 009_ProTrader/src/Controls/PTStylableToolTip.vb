' Owner-drawn tooltip coloured from the workspace text-box style and recoloured on each
' OnStyleChange event. The container constructor chains to the parameterless one and then
' registers the tooltip, so it is disposed along with that container. Drawing uses the standard
' background, border and text with TextOptions.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports ProTrader.workspace

Namespace Controls
Public Class PTStylableToolTip
    Inherits System.Windows.Forms.ToolTip

    Private components As System.ComponentModel.IContainer

    Public Sub New(container As IContainer)
        Me.New()
        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before anything else, since it switches on OwnerDraw, without
    ''' which ToolTip_Draw is never raised.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        UpdateStyle()

        AddHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            components?.Dispose()

            RemoveHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.OwnerDraw = True
    End Sub

    ''' <summary>
    ''' Reached only because OwnerDraw is True; the back and fore colours set in UpdateStyle feed
    ''' these default draw calls.
    ''' </summary>
    Private Sub ToolTip_Draw(sender As Object, e As DrawToolTipEventArgs) Handles Me.Draw
        e.DrawBackground()
        e.DrawBorder()
        e.DrawText(Me.TextOptions)
    End Sub

    Private Sub UpdateStyle()
        Dim winStyle As PTWindowStyle = Main.Main.workspace.styles.window
        ForeColor = winStyle.textBoxFont.foreColor.ToColor
        BackColor = winStyle.textBoxBackColor.ToColor
    End Sub

    ''' <summary>
    ''' Read on every draw, so a change applies the next time the tip shows; the default WordBreak
    ''' wraps long text onto several lines.
    ''' </summary>
    Public Property TextOptions As TextFormatFlags = TextFormatFlags.WordBreak
End Class
End Namespace
