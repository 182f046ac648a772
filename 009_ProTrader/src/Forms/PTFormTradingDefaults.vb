' A dialog that lets the current user view and edit their account's trading defaults: order size,
' stop-limit gap, whether buy and sell buttons are enabled, and how orders are entered. On load it
' fetches the account record from the application configuration and fills the controls from it. OK
' validates the two text boxes, writes the values back into that account object and closes with
' DialogResult.OK. Cancel closes without writing anything. SetLanguage sets the captions on load
' and again whenever the workspace raises its language update event.
Imports ProTrader.config
Imports ProTrader.Controls

Namespace Forms
Public Class PTFormTradingDefaults
    Inherits PTForm


    Public Sub New()
        ' Used when the form is opened on its own, so it is neither loaded by the workspace nor
        ' dockable.
        MyClass.New(False, False)
    End Sub

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        If ProTrader.Main.Main.workspace IsNot Nothing Then
            ' The handler is attached only if a workspace exists, so a form built without one
            ' keeps its load-time captions.
            AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

    End Sub

    ''' <summary>
    ''' Set in OnLoadCore and written to by the OK handler, so OK relies on the form having loaded
    ''' first.
    ''' </summary>
    Private mCurrentAcc As PTConfiguration.PTAccountWorkspaces

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.trading.defaults")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        SetLanguage()
        mFormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        mCurrentAcc = ProTrader.Main.Main.config.GetAccountInfo(Base.PTUser.currentUser)
        TextBoxOrderSize.Text = mCurrentAcc.tradingDefaults.orderSize.ToString()
        TextBoxStopLimitGap.Text = mCurrentAcc.tradingDefaults.stopLimitGap.ToString()
        chkEnableBuyAndSellButtons.Checked = mCurrentAcc.tradingDefaults.buyAndSellEnabled

        ' Each button is checked by comparing against the stored mode, so at most one of the three
        ' ends up checked.
        InteractiveOrderRadioButton.Checked = mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.Interactive
        SingleClickOrderRadioButton.Checked = mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.SingleClick
        DoublickOrderRadioButton.Checked = mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.DoubleClick

        TextBoxOrderSize.Focus()
    End Sub

    Public Overrides Sub UpdateLanguage()
        SetLanguage()

        ' Own captions are set before the base class updates its shared parts.
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()
        ButtonOK.Text = mStrings.GetValue("button.ok")
        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        LabelOrderSize.Text = mStrings.GetValue("lbl.order.size")
        LabelStopLimitGap.Text = mStrings.GetValue("lbl.stop.limit.gap")
        chkEnableBuyAndSellButtons.Text = mStrings.GetValue("lbl.enable.buy.and.sell.buttons")

        SelectOrderPreferenceGroupBox.Text = mStrings.GetValue("lbl.select.order.preference")
        SingleClickOrderRadioButton.Text = mStrings.GetValue("lbl.single.click.order")
        DoublickOrderRadioButton.Text = mStrings.GetValue("lbl.double.click.order")
        InteractiveOrderRadioButton.Text = mStrings.GetValue("lbl.show.ticket.order")
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()

        SelectOrderPreferenceGroupBox.ApplyGroupBoxStyle()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Try
            ' If validation fails, the handler returns before anything is written and the dialog
            ' stays open.
            If Not ValidateControlText(TextBoxOrderSize, PTControlValidation.VALIDATE_QUANTITY, ProTrader.Main.Main.ptApplication.QuantityLimit) Then Return
            If Not ValidateControlText(TextBoxStopLimitGap, PTControlValidation.VALIDATE_INT) Then Return

            mCurrentAcc.TradingProperties.orderSize = Utilities.Conversion.StrToInt(TextBoxOrderSize.Text)
            mCurrentAcc.tradingDefaults.stopLimitGap = Utilities.Conversion.StrToInt(TextBoxStopLimitGap.Text)
            mCurrentAcc.tradingDefaults.buyAndSellEnabled = chkEnableBuyAndSellButtons.Checked

            If SingleClickOrderRadioButton.Checked Then
                mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.SingleClick
            ElseIf DoublickOrderRadioButton.Checked Then
                mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.DoubleClick
            Else
                mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.Interactive
            End If

            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' On an exception the dialog stays open, and any fields already assigned above keep
            ' their new values.
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
End Namespace
