' Relays mouse activity from two labels, and from the control's own surface, as four control-level
' events, so a host can wire clicks and hover highlighting once rather than per label. Clicks and
' double-clicks on either label raise the same events. Enter and leave on the control or on either
' label raise the highlight events.
Option Explicit On
Option Strict On

Public Class PTPriceSuperscriptControl
    Public Event dblClick(ByVal sender As Object, ByVal e As System.EventArgs) 'Double click
    Public Event sngClick(ByVal sender As Object, ByVal e As System.EventArgs) 'Single click
    Public Event highlightOn(ByVal sender As Object, _
                             ByVal e As System.EventArgs) 'Highlight on
    Public Event highlightOff(ByVal sender As Object, _
                              ByVal e As System.EventArgs) 'Highlight off

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    'Underlying Label mouse functions
    ' -------------------------------------
    Private Sub lblPip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPip.Click    'Single click
        ' The sender passed on is the clicked label, not this control, so listeners needing the
        ' control must not rely on sender.
        RaiseEvent sngClick(sender, e)
    End Sub
    Private Sub lblPip_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPip.DoubleClick    'Double click
        RaiseEvent dblClick(sender, e)
    End Sub

    Private Sub lblSuperscript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSuperscript.Click    'Single click
        RaiseEvent sngClick(sender, e)
    End Sub
    Private Sub lblSuperscript_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSuperscript.DoubleClick    'Double click
        RaiseEvent dblClick(sender, e)
    End Sub

    ''' <summary>
    ''' The control and both labels share this handler, so moving between them can produce a leave
    ''' and an enter back to back.
    ''' </summary>
    Private Sub lblPip_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter, lblPip.MouseEnter, lblSuperscript.MouseEnter 'Mouse enter - highlight
        RaiseEvent highlightOn(sender, e)
    End Sub
    Private Sub lblPip_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, lblPip.MouseLeave, lblSuperscript.MouseLeave 'Mouse leave - noHighlight
        RaiseEvent highlightOff(sender, e)
    End Sub
End Class
