Namespace Controls

    ''' <summary>
    ''' The update button of the screens that load in the background: disabled while a load runs,
    ''' enabled again from the loading thread when it ends.
    ''' </summary>
    Public Class PTWaitButton
        Inherits DevExpress.XtraEditors.SimpleButton

        ''' <summary>Sets Enabled on the button's own thread, from any thread.</summary>
        Public Sub SetEnabledThreaded(ByVal enabled As Boolean)
            If InvokeRequired Then
                BeginInvoke(New Action(Of Boolean)(AddressOf SetEnabledThreaded), enabled)
            Else
                Me.Enabled = enabled
            End If
        End Sub

    End Class

End Namespace
