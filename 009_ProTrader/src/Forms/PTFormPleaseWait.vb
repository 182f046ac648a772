Imports ProTrader.Strings

Namespace Forms
Partial Public Class PTFormPleaseWait : Inherits System.Windows.Forms.Form

    Private mResStr As PTStrings

    Enum PTFormPleaseWaitStatus
        eStatusConnecting = 1
        eStatusLoading = 2
        eInitializing = 3
        eTerminating = 4
    End Enum

    Public Sub New()
        MyBase.New()

        mResStr = Main.Main.Strings

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Property status() As String
        Get
            Return LabelStatus.Text
        End Get
        Set(ByVal Value As String)
            LabelStatus.Text = Value
            ' Update paints the invalidated label straight away instead of waiting for the message
            ' loop.
            Me.Update()
        End Set
    End Property

    Public Property percentageOfCompletion() As Integer
        Get
            Return ProgressBar.Value
        End Get
        Set(ByVal Value As Integer)
            ' ProgressBar rejects a value outside Minimum..Maximum with
            ' ArgumentOutOfRangeException, so after load a value of 150 throws.
            ProgressBar.Value = Value
            Me.Refresh()
        End Set
    End Property

    Public Sub SetStatus(ByVal eStatus As PTFormPleaseWaitStatus)
        ' Any failure to look up a string, including a null string table, leaves the label empty
        ' instead of raising an error.
        Try
            Select Case eStatus
                Case PTFormPleaseWaitStatus.eStatusConnecting
                    LabelStatus.Text = mResStr.GetValue("status.connecting")
                Case PTFormPleaseWaitStatus.eStatusLoading
                    LabelStatus.Text = mResStr.GetValue("status.loading")
                Case PTFormPleaseWaitStatus.eInitializing
                    LabelStatus.Text = mResStr.GetValue("status.initializing")
                Case PTFormPleaseWaitStatus.eTerminating
                    LabelStatus.Text = mResStr.GetValue("status.terminating")
                ' Values outside 1–4, such as a cast 0, clear the label.
                Case Else
                    LabelStatus.Text = ""
            End Select
        Catch
            LabelStatus.Text = ""
        End Try
        Me.Refresh()
    End Sub

    Private Sub ICSFormPleaseWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An exception part-way through is swallowed. The remaining fields, including the progress
        ' range, are then left as designed, and the form still opens.
        Try
            Me.Text = mResStr.GetValue("title.please.wait")
            LabelProduct.Text = Main.Main.ptApplication.ApplicationName
            LabelCopyrightYears.Text = Main.Main.ptApplication.Copyright

            'Setup the progress bar
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
        Catch
        End Try
    End Sub
End Class
End Namespace
