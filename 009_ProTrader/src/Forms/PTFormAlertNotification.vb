Imports ProTrader.Utilities.Format

Namespace Forms
Public Class PTFormAlertNotification
    Inherits PTForm

    ''' <summary>
    ''' Tells the caller how the popup was closed. Read it after the form has closed.
    ''' </summary>
    Public Enum PTAlertNotificationResult
        cancelled
        reset
        dismissed
    End Enum

    ''' <summary>
    ''' Must be set before the form loads, because the label text and the popupShown flag both read
    ''' it.
    ''' </summary>
    Public alert As ProTrader.Base.PTPriceAlert
    Public result As PTAlertNotificationResult
    Private mWave As New ProTrader.Base.PTWaveFile
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.alert.notification")
        End Get
    End Property

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
    End Sub

    Private Sub PlayAudio()
        ' The file name is read from the workspace styles on every play, so a changed setting
        ' applies to the next alert.
        If ProTrader.Main.Main.workspace.styles.priceAlerts.playAudio Then
            mWave.fileName = ProTrader.Main.Main.workspace.styles.priceAlerts.audioFile
            mWave.Play()
        End If
    End Sub

    Protected Overrides Sub OnLoadCore()

        ' must do this before updatestyle
        mFormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

        UpdateLanguage()
        ' Stays cancelled unless a button sets it, so closing from the title bar reports cancelled
        ' to the caller.
        result = PTAlertNotificationResult.cancelled

        ' Play audio file
        PlayAudio()

        ' mark the popup as being shown so it is not shown again
        alert.popupShown = True

    End Sub

    Public Overrides Sub UpdateLanguage()
        Me.ButtonDismiss.Text = mStrings.GetValue("button.dismiss")
        Me.ButtonOpen.Text = mStrings.GetValue("button.open")
        Me.ButtonReset.Text = mStrings.GetValue("button.reset")

        Me.LabelLine1.Text = mStrings.GetValue("lbl.alert.target.has.been.reached")

        With Me.LabelLine2
            ' Cash alerts read "<long name> <buy or sell text> <price>". Options read "<long name>
            ' <strike> <call or put, buy or sell text> <price>".
            .Text = alert.productLongName + " "
            If alert.isCash Then
                If alert.isBuy Then
                    .Text += mStrings.GetValue("lbl.alert.buy.at")
                Else
                    .Text += mStrings.GetValue("lbl.alert.sell.at")
                End If
                .Text += " " + FormatPrice(alert.price, alert.productShortName, False)
            Else
                .Text += FormatPrice(alert.strike, alert.productShortName, False) + " "
                If alert.isCall Then
                    If alert.isBuy Then
                        .Text += mStrings.GetValue("lbl.alert.call.buy.at")
                    Else
                        .Text += mStrings.GetValue("lbl.alert.call.sell.at")
                    End If
                Else
                    If alert.isBuy Then
                        .Text += mStrings.GetValue("lbl.alert.put.buy.at")
                    Else
                        .Text += mStrings.GetValue("lbl.alert.put.sell.at")
                    End If
                End If
                .Text += " " + FormatPrice(alert.price, alert.productShortName, False)
            End If
        End With

        MyBase.UpdateLanguage()
    End Sub

    Private Sub ButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpen.Click
        Try

            Dim d As New PTFormAlert(False, False)
            d.Alert = alert
            ' Fires on FormClosing, before the dialog is gone, so the reset happens while it is
            ' still closing.
            AddHandler d.FormClosing, AddressOf OnPriceAlertDialogClosing
            d.ShowNonModalOnTop()


        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub
    Private Sub OnPriceAlertDialogClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)

        Try

            ' Closing the edit dialog, by any route, marks this popup as reset and closes it too.
            ' ButtonOpen is passed only as the sender.
            ButtonReset_Click(Me.ButtonOpen, New System.EventArgs)

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub

    Private Sub ButtonDismiss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDismiss.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' Remove the alert
            ProTrader.Main.Main.workspace.priceAlerts.Remove(alert)

            result = PTAlertNotificationResult.dismissed
            Me.Close()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonReset.Click
        ' ########################################################################################################################
        ''' <summary>
        ''' This event handles when the  'reset' button is clicked.
        ''' It checks if the calling thread is the same as the thread on which UI actions are performed
        ''' If not, it uses Invoke to execute the code on the UI thread, which is required when interacting with UI components.
        ''' The method sets the alert result to reset, then closes the alert.
        ''' If an exception occurs during this process, it is caught and an error message is displayed to the user.
        ''' </summary>
        ' ########################################################################################################################
        If Me.InvokeRequired Then
            Me.Invoke(New EventHandler(AddressOf ButtonReset_Click), New Object() {sender, e})
        Else
            Try
                result = PTAlertNotificationResult.reset

                Me.Close()

            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End If
    End Sub
End Class
End Namespace
