' Handles the order ticket's control events. Buy and sell clicks go through PlaceAnOrder_hlpr,
' which disables both buttons, validates the order, then either places it or resets the form. The
' order-type and time-in-force combos rewrite the button captions, seed the limit price and its
' step, and set tooltips. A product change widens the strike range, holds the buttons off,
' requests a price, reloads expiries and moves the throttle. UpdateStrike rebuilds the strike
' step, range and tooltip from the option quote row. The shared fields mOperation, product and
' mOpenPosition steer most branches. SetStatus, UpdateExpiry and UpdateStrike re-run themselves on
' the UI thread through the top-level control, or through the control itself when there is none.
Imports System.Threading.Thread
Imports System.Threading

Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements Base.IOrderForm

    'localization


    Protected Overridable Sub RadioButtonPut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonPut.Click
        ' Call and Cash are cleared before Put is checked, so only one of the three option radios
        ' stays set before RadioButtonCallOrPut runs.
        RadioButtonCall.Checked = False
        RadioButtonCash.Checked = False
        RadioButtonPut.Checked = True
        RadioButtonCallOrPut()
    End Sub

    ' A size button sets the size, as its label reads, and the step of the size box's arrows.
    Private Sub RadioButtonOne_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonOne.Click
        NumericUpDownSize.Increment = 1
        ' Math.Min keeps the value inside the box's range: with a Maximum of 50, the hundred
        ' button sets the step to 100 but the value to 50, because a NumericUpDown throws when
        ' given a value above its Maximum.
        NumericUpDownSize.Value = Math.Min(NumericUpDownSize.Increment, NumericUpDownSize.Maximum)
    End Sub

    Private Sub RadioButtonTen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonTen.Click
        NumericUpDownSize.Increment = 10
        NumericUpDownSize.Value = Math.Min(NumericUpDownSize.Increment, NumericUpDownSize.Maximum)
    End Sub

    Private Sub RadioButtonHundred_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonHundred.Click
        NumericUpDownSize.Increment = 100
        NumericUpDownSize.Value = Math.Min(NumericUpDownSize.Increment, NumericUpDownSize.Maximum)
    End Sub


    ''' <summary>
    ''' Both ticket buttons pass winform_ticket as the order method; only the buy/sell indicator
    ''' differs between them.
    ''' </summary>
    Protected Overridable Sub ButtonBuy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBuy.Click
        PlaceAnOrder_hlpr( _
          BridgeTraderInterfaces.BridgeTraderBuyIndicator.BT_BUY, Base.PTOrder.orderMethods.winform_ticket)
    End Sub

    Protected Overridable Sub ButtonSell_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSell.Click
        PlaceAnOrder_hlpr( _
          BridgeTraderInterfaces.BridgeTraderBuyIndicator.BT_SELL, Base.PTOrder.orderMethods.winform_ticket)
    End Sub

#Region "Center"
    ''' <summary>
    ''' Places an order
    ''' </summary>
    ''' <param name="buyOrSell">Buy or sell indicator</param>
    Protected Sub PlaceAnOrder_hlpr( _
      ByVal buyOrSell As BridgeTraderInterfaces.BridgeTraderBuyIndicator, _
      ByVal orderMethod As Base.PTOrder.orderMethods _
    )
        ' The flag starts True, so ResetForm in Finally runs only when ValidOrder returns False or
        ' ValidOrder or PlaceAnOrder throws.
        Dim blnvalidOrder As Boolean = True
        ' The outer Try catches failures from PlaceAnOrder itself and reports them through
        ' AlertException, not through mMsgBox.
        Try

            Dim exHolder As Exception = Nothing
            ' Failures while disabling buttons or validating are held in exHolder and shown with
            ' mMsgBox.ErrorMsg, so PlaceAnOrder is never attempted after a validation exception.
            Try
                ' Both buttons go off before validation, so a second click or Enter cannot start
                ' another order while this one is checked; this method turns them back on only
                ' through ResetForm in Finally.
                ButtonEnabled(False, ButtonBuy)
                ButtonEnabled(False, ButtonSell)
                ' ValidOrder receives True for a buy and False for a sell.
                blnvalidOrder = ValidOrder((buyOrSell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.BT_BUY))
                ' Refresh repaints the disabled buttons before the order is sent.
                If blnvalidOrder Then Me.Refresh()
            Catch ex As Exception
                exHolder = ex
                blnvalidOrder = False
            End Try
            ' An order that is invalid without an exception is neither placed nor reported here;
            ' only the reset in Finally follows.
            If exHolder Is Nothing AndAlso blnvalidOrder Then
                PlaceAnOrder(buyOrSell, orderMethod)
            ElseIf Not exHolder Is Nothing Then
                mMsgBox.ErrorMsg(exHolder)
            End If

        Catch ex As Exception
            blnvalidOrder = False
            AlertException(ex)
        Finally
            If Not blnvalidOrder Then ResetForm()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The status token goes to the base handler and is also looked up in mStrings, so the status
    ''' label shows the localized text; SetStatus marshals to the UI thread when needed.
    ''' </summary>
    Protected Overrides Sub AlertExceptionUI(ByVal statusToken As String, ByVal exCaught As Exception)
        MyBase.AlertExceptionUI(statusToken, exCaught)
        SetStatus(mStrings.GetValue(statusToken))
    End Sub

    ''' <summary>Once an order is done or refused, the buttons that placing it disabled are set again for the ticket.</summary>
    Protected Overrides Sub ResetFormUI()
        ' The base reset runs first, then the buy/sell buttons take their current enabled state.
        MyBase.ResetFormUI()
        BuySellButtonEnabled()
    End Sub

    ''' <summary>
    ''' When the Tag holds FormSettings, dismiss closes the associated dock window instead of the
    ''' form; if that window is Nothing the click does nothing.
    ''' </summary>
    Private Sub ButtonDismiss_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDismiss.Click
        If Me.Tag IsNot Nothing AndAlso TypeOf Me.Tag Is FormSettings Then
            If CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then
                CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

#Region "Change"

    ''' <summary>
    ''' The order type sets the button captions, the time-in-force choices, and whether the limit
    ''' box and the time-in-force combo can be used.
    ''' </summary>
    Private Sub cboOrderType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboOrderType.SelectedIndexChanged
        Dim orderType As BridgeTraderInterfaces.BridgeTraderOrderType

        If Not Me.DesignMode Then
            Try
                ' Or evaluates both sides; an empty selection (-1) in either combo exits before
                ' the SelectedItem casts below.
                If cboOrderType.SelectedIndex < 0 Or cboProduct.SelectedIndex < 0 Then
                    Exit Sub
                End If
                Dim items As List(Of Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce))

                orderType = CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject
                items = cboOrderTypeExt.Items
                ' Order types other than these three leave the captions as they were.
                Select Case orderType
                    Case BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_TYPE_STOP
                        ' Stop and limit captions put the limit box's price on a second line
                        ' through vbCrLf.
                        ButtonSell.Text = mStrings.GetValue("button.sell.stop") & Microsoft.VisualBasic.vbCrLf & _
                          mAtSymbol & "  " & Utilities.Format.FormatPrice(Convert.ToDouble(NumericUpDownLimit.Value), product, False)
                        ButtonBuy.Text = mStrings.GetValue("button.buy.stop") & Microsoft.VisualBasic.vbCrLf & _
                          mAtSymbol & "  " & Utilities.Format.FormatPrice(Convert.ToDouble(NumericUpDownLimit.Value), product, False)

                    ' Market captions keep one line: the button's Tag text plus the last bid for
                    ' sell and the last ask for buy.
                    Case BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_TYPE_MARKET
                        ButtonSell.Text = CStr(ButtonSell.Tag) & "  " & mAtSymbol & "  " & _
                          Utilities.Format.FormatPrice(mLastBid, product, False)
                        ButtonBuy.Text = CStr(ButtonBuy.Tag) & "  " & mAtSymbol & "  " & _
                          Utilities.Format.FormatPrice(mLastAsk, product, False)

                    Case BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_TYPE_LIMIT
                        ButtonSell.Text = mStrings.GetValue("button.sell.limit") & Microsoft.VisualBasic.vbCrLf & _
                          mAtSymbol & "  " & Utilities.Format.FormatPrice(Convert.ToDouble(NumericUpDownLimit.Value), product, False)
                        ButtonBuy.Text = mStrings.GetValue("button.buy.limit") & Microsoft.VisualBasic.vbCrLf & _
                          mAtSymbol & "  " & Utilities.Format.FormatPrice(Convert.ToDouble(NumericUpDownLimit.Value), product, False)

                End Select
                FillExtCombos(orderType, cboOrderTypeExt)

                FillNumericUpDownContingent()
                'set limit control enabled if stop, limit order type
                NumericUpDownLimit.Enabled = orderType = BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_TYPE_STOP OrElse orderType = BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_TYPE_LIMIT
                ' The time-in-force combo is usable only for non-market orders that offer a
                ' choice; a list with a single entry stays disabled.
                cboOrderTypeExt.Enabled = orderType <> BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_TYPE_MARKET AndAlso cboOrderTypeExt.Items.Count > 1
            Catch ex As Exception
                ' Errors here are only written through DebugMsg and never shown to the user.
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Seeds the limit price while the limit box is still at its minimum, then sets the
    ''' time-in-force tooltip.
    ''' </summary>
    Private Sub cboOrderTypeExt_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboOrderTypeExt.SelectedIndexChanged
        Dim displayedFillPrice As Double
        Dim stopLimitPrice As Double
        Dim positionClosingBid As Double
        Dim validQuote As Boolean

        If Not DesignMode Then
            Try

                'set stop limit value based on two tick division
                If NumericUpDownLimit.Value = NumericUpDownLimit.Minimum Then
                    ' A limit value equal to Minimum is treated as not yet entered. Close orders
                    ' take their price from GetStopLimitValueForClose; other orders derive it from
                    ' the displayed fill price for the buy/sell side, the product and the order
                    ' type.
                    If mOperation = Models.PTOrderOperationType.Close Then
                        stopLimitPrice = GetStopLimitValueForClose(positionClosingBid)
                    Else
                        displayedFillPrice = GetDisplayedFillPrice(IsBuy, validQuote)
                        stopLimitPrice = GetStopLimitValue(displayedFillPrice, product, CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject, mOperation)
                    End If
                    ' Decimals and step follow the product's decimal places, and SetLimitIncrement
                    ' also moves Minimum to that step.
                    SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product), NumericUpDownLimit)

                    ' For ChangeOrder the computed price is not written, so the existing order's
                    ' limit value stays in the box.
                    If mOperation <> Models.PTOrderOperationType.ChangeOrder Then
                        NumericUpDownLimit.Value = CDec(stopLimitPrice)
                    End If
                End If
                ' Each known time in force gets its own tooltip string; AT_THE_OPEN reuses the
                ' "lbl.order.excercise.market" text, and any other value clears the tooltip.
                If Not cboOrderTypeExt.SelectedItem Is Nothing Then
                    Select Case CType(cboOrderTypeExt.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce)).valueObject
                        Case BridgeTraderInterfaces.BridgeTraderTimeInForce.BT_TIME_IN_FORCE_GOOD_UNTIL_CANCELED
                            ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("ttip.order.good.until.cancel"))
                        Case BridgeTraderInterfaces.BridgeTraderTimeInForce.BT_TIME_IN_FORCE_SPECIFIED_DATE
                            ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("ttip.order.good.to.week"))
                        Case BridgeTraderInterfaces.BridgeTraderTimeInForce.BT_TIME_IN_FORCE_END_OF_DAY
                            ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("ttip.order.end.of.day"))
                        Case BridgeTraderInterfaces.BridgeTraderTimeInForce.BT_TIME_IN_FORCE_AT_THE_OPEN
                            ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("lbl.order.excercise.market"))
                        Case Else
                            ToolTip.SetToolTip(cboOrderTypeExt, "")
                    End Select
                End If
            Catch ex As Exception
                Me.Cursor = Cursors.Default
                mMsgBox.ErrorMsg(ex)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Enter fires whichever side is the only one enabled; if both or neither are enabled, focus
    ''' moves to the product combo instead.
    ''' </summary>
    Private Sub PTFormOrder_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            If ButtonBuy.Enabled And Not ButtonSell.Enabled Then
                ButtonBuy_Click(sender, e)
            ElseIf Not ButtonBuy.Enabled And ButtonSell.Enabled Then
                ButtonSell_Click(sender, e)
            Else
                Me.cboProduct.Focus()
            End If
        End If
    End Sub

#End Region

#Region "cboTenor"
    ''' <summary>
    ''' mFormLoaded keeps tenor changes made during loading from refreshing strikes.
    ''' </summary>
    Private Sub cboTenor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTenor.SelectedIndexChanged
        If Not DesignMode AndAlso mFormLoaded Then
            UpdateStrikesOnConfigChange()
        End If
    End Sub
#End Region

#Region "NumericUpDownStrike"
    ''' <summary>
    ''' cp is never assigned, so UpdatePrice receives Nothing, as on a product change, but with
    ''' False where the product change passes True.
    ''' </summary>
    Private Sub NumericUpDownStrike_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownStrike.ValueChanged
        Dim cp As FxBPricesInterfaces.ICompanyPrices

        If Not DesignMode AndAlso mFormLoaded Then
            UpdatePrice(cp, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Only updates whose symbol equals the selected product are taken by this form.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        'Does the symbol passed the event have the price fields we care about?
        If Symbol.Symbol = product Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "cboProduct"
    ''' <summary>
    ''' This is the price-feed path; errors are only logged through DebugMsg, so a failing update
    ''' does not raise a message box.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
        Try
            UpdatePrice(companyPrice, False, False)
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The product change runs in a fixed order: reset the strike range, hold the buttons off,
    ''' request a price, reload expiries, then move the throttle.
    ''' </summary>
    Protected Overridable Sub cboProduct_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboProduct.SelectedIndexChanged

        Dim cp As FxBPricesInterfaces.ICompanyPrices

        If Not DesignMode Then
            Try
                Me.Cursor = Cursors.WaitCursor

                ' This is assigned before the -1 check, so an empty selection stores Nothing.
                mSelectedProduct = CType(cboProduct.SelectedItem, Models.PTListItem(Of String))
                ' Apart from Close, the expiry combo is emptied at once; UpdateExpiry empties and
                ' refills it below in every case.
                If mOperation <> Models.PTOrderOperationType.Close Then
                    clearComboExpiry()
                End If
                ' The strike box is opened to 0..mMAX_VALUE with step 1, so a strike left from the
                ' previous product stays a legal value until UpdateStrike narrows the range.
                NumericUpDownStrike.Increment = 1
                NumericUpDownStrike.Maximum = mMAX_VALUE
                NumericUpDownStrike.Minimum = 0


                SetWindowTitle()
                If cboProduct.SelectedIndex < 0 Then Exit Sub

                If mEnableBuySellButtons Then
                    ' don't enable buy/sell buttons until user initiates actions in ui is new pricing received
                    mEnableBuySellButtons = False
                    mEnableButtonsOnPriceUpdate = True
                End If
                ' This runs after the flags flip, so the buttons show the held-off state at once.
                BuySellButtonEnabled()

                ' The captions drop back to the Tag text, removing a price left from the previous
                ' product.
                ButtonBuy.Text = CStr(ButtonBuy.Tag)
                ButtonSell.Text = CStr(ButtonSell.Tag)
                LabelStatus.Text = ""
                mUpdateStrikeParam = True
                cp = Nothing ' don't have this when doing an update from here
                ' at this point the UpdatePrice function and OnFormUpdatePrice event 
                ' handler function have been split out to allow for 
                ' a refactor of how update prices are handled by this form
                ' in the case of when the product is changed via cboProduct_SelectionChanged 
                ' a call to UpdatePrice is made with a Nothing value supplied to the first parameter of cp
                ' (in previous versions it made a call to NewPriceInterceptor 
                '  which used the PricesDataProvider to get a new price for the product selected.
                '  ConnectToSocket gets called NewPriceInterceptor)
                ' it also calls UpdateExpiry inline.
                ' in the new code we want to do that from inside of separate thread
                ' via UpdatePrice call. So UpdateExpiry should only be called from within 
                ' context of an update price scenario.
                ' on cboProduct change for now set an internal flag that is used to 
                ' determine if UpdateExpiry should be executed which will occur if 
                ' the called to UpdatePrice result in a valid UpdatePriceCore execution.

                UpdatePrice(cp, False, True)
                ' Invoke blocks until the UI thread has run UpdateExpiry, so the throttle changes
                ' below come after the expiry list is rebuilt.
                If cboTenor.InvokeRequired Then
                    If Not Me.TopLevelControl Is Nothing Then
                        Me.TopLevelControl.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry), New Object() {})
                    Else
                        cboTenor.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry), New Object() {})
                    End If
                Else
                    UpdateExpiry()
                End If
                ' The throttle is removed for the newly chosen product and reset to default for
                ' the product just left.
                If Not String.IsNullOrEmpty(product) Then
                    Main.Main.ptApplication.ThrottleRemove(product)
                End If
                If mPreviousProduct IsNot Nothing AndAlso mPreviousProduct.Length > 0 Then
                    Main.Main.ptApplication.ThrottleResetToDefault(mPreviousProduct)
                End If
                ' Remembering the current product lets the next change know which throttle to
                ' restore.
                mPreviousProduct = product
                FillNumericUpDownContingent()
            Catch ex As Exception
                Me.Cursor = Cursors.Default
                mMsgBox.ErrorMsg(ex)
            Finally
                ' Finally also runs on the early Exit Sub for an empty selection, so the workspace
                ' is told of every change.
                NotifyWorkspaceChanged()
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub
#End Region

#Region "CheckBoxComm"
    Private Sub CheckBoxCommission_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxCommission.Click
        TextBoxCommission.Visible = CheckBoxCommission.Checked
    End Sub

    ''' <summary>
    ''' This has no Handles clause, so it runs only where it is attached with AddHandler.
    ''' </summary>
    Private Sub TextBoxAcc_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            UpdateAccount()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region


    ''===================================================================================
    Protected Delegate Sub dlgSetStatus(ByVal text As String)
    ''' <summary>
    ''' Called off the UI thread, SetStatus re-invokes itself with the same text and returns after
    ''' the UI thread has run it.
    ''' </summary>
    Protected Sub SetStatus(ByVal text As String)
        If LabelStatus.InvokeRequired Then
            If Not Me.TopLevelControl Is Nothing Then
                Me.TopLevelControl.Invoke(New dlgSetStatus(AddressOf SetStatus), _
                      New Object() {text})
            Else
                LabelStatus.Invoke(New dlgSetStatus(AddressOf SetStatus), _
                      New Object() {text})
            End If
        Else
            ' we require a label to see if the text fits autosized
            ' we can then use the result to change the alignment
            ' peviously this was being done on the form itself thus slowing down the paint
            ' it now will be done in memory with an invisible label
            Dim lblAutoSizer As New Label
            lblAutoSizer.AutoSize = True
            lblAutoSizer.Text = text
            ' Text wider than the status label is aligned to the top so wrapped lines start at the
            ' top; text that fits is centred vertically.
            If lblAutoSizer.Width > LabelStatus.Width Then
                LabelStatus.TextAlign = ContentAlignment.TopLeft
            Else
                LabelStatus.TextAlign = ContentAlignment.MiddleLeft
            End If
            LabelStatus.Text = text
        End If
    End Sub

    Protected Overridable Sub SetTitleStrings()
        ' In the designer the title strings are not loaded from mStrings.
        If Not Me.DesignMode Then
            mChangeTitle = mStrings.GetValue("title.change.order")
            mCloseTitle = mStrings.GetValue("title.close.order")
            mCreateTitle_ = mStrings.GetValue("title.create.order._")
            mCreateTitle = mStrings.GetValue("title.create.order")
        End If
    End Sub

    ''' <summary>
    ''' Four or more decimals give a step of 0.0001 (Decimal 1 with scale 4); fewer give 0.01. For
    ''' example, 5 decimals show 0.0001 steps to 5 places, while 0 decimals still step 0.01 but
    ''' display whole numbers. Minimum becomes the step, which excludes zero and makes Minimum the
    ''' "unset" value the time-in-force handler checks.
    ''' </summary>
    Private Sub SetLimitIncrement( _
      ByVal decimalPlaces As Integer, _
      ByVal numUpDown As NumericUpDown)
        numUpDown.DecimalPlaces = decimalPlaces

        If numUpDown.DecimalPlaces >= 4 Then
            numUpDown.Increment = New Decimal(1, 0, 0, False, 4)
        Else
            numUpDown.Increment = New Decimal(1, 0, 0, False, 2)
        End If

        numUpDown.Minimum = numUpDown.Increment
    End Sub

    Private Sub SetTypeFromOpenPosition()
        Dim item1 As Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)
        Dim item2 As Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce)

        ' The order type is chosen first because its change handler refills the time-in-force
        ' combo that the second loop searches; an unmatched value leaves that combo's selection
        ' unchanged.
        For Each item1 In cboOrderType.Items
            If item1.valueObject = mOpenPosition.OrderType Then
                cboOrderType.SelectedIndex = cboOrderType.Items.IndexOf(item1)
                Exit For
            End If
        Next
        For Each item2 In cboOrderTypeExt.Items
            If item2.valueObject = mOpenPosition.TimeInForce Then
                cboOrderTypeExt.SelectedIndex = cboOrderTypeExt.Items.IndexOf(item2)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The old index is kept across the clear and passed to SetControl; when nothing was selected
    ''' before and the new list has entries, the first entry is chosen. A Nothing list leaves the
    ''' combo empty.
    ''' </summary>
    Private Sub UpdateExpiry()
        Dim sel As Integer
        Dim ary As List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay))

        sel = Me.cboTenor.SelectedIndex
        clearComboExpiry()

        Select Case Me.OperationType
            ' Close and change orders take their expiries from GetExpiryForCloseOrder; other
            ' operations use the application's expiry list for the product.
            Case Models.PTOrderOperationType.Close, Models.PTOrderOperationType.ChangeOrder
                ary = Me.GetExpiryForCloseOrder()
            Case Else
                ary = Main.Main.ptApplication.ExpiryList(Me.product)
        End Select

        If ary IsNot Nothing Then
            Models.PTListItem(Of Models.Application.ExpiryDisplay).SetControl(cboTenor, ary, sel)
            If sel = -1 AndAlso ary.Count > 0 Then cboTenor.SelectedIndex = 0
        End If


    End Sub

    ''' <param name="productChanged">useful to always bump strikes default without prodChanged producer may need to keep a cache of value or something</param>
    Private Sub UpdateStrike( _
      ByRef price As FxBPricesInterfaces.IPrices, _
      Optional ByVal productChanged As Boolean = False)

        ' This handler can run on a price thread. It re-invokes itself on the UI thread with the
        ' same arguments.
        If cboTenor.InvokeRequired Then
            If Not Me.TopLevelControl Is Nothing Then
                Me.TopLevelControl.Invoke(New dlgUpdateStrike(AddressOf Me.UpdateStrike), New Object() {price, productChanged})
            Else
                cboTenor.Invoke(New dlgUpdateStrike(AddressOf Me.UpdateStrike), New Object() {price, productChanged})
            End If
            Exit Sub
        End If
        ' The tenor is the date's string when the selected item is a date, otherwise the tenor of
        ' the selected ExpiryDisplay.
        Dim tenor As String
        If IsDate(GetSelectedLookUpItem(cboTenor)) Then
            tenor = GetSelectedLookUpItem(cboTenor).ToString
        ElseIf GetSelectedLookUpItem(cboTenor) IsNot Nothing Then
            tenor = CType(GetSelectedLookUpItem(cboTenor), Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
        End If

        ' An empty tenor, or none (a position without expiry), returns before the strike control or
        ' the limit increment are touched.
        If tenor = "" Then 'occurs at initialization 
            Return
        End If


        Dim opType As FxBPricesInterfaces.fxbOptionType

        ' Any state with Call unchecked, Cash included, is priced as a put.
        If RadioButtonCall.Checked Then
            opType = FxBPricesInterfaces.fxbOptionType.fxbCall
        Else
            opType = FxBPricesInterfaces.fxbOptionType.fxbPut
        End If

        Dim price2 As FxBPricesInterfaces.ICompanyPrices

        'get current
        price2 = Me.mApplication.GetCurrentPrice(Me.product)
        'this is clunky, thesis 'not using variant arrays' has worked well hitherto but lets make an exception because we agree its clunky
        Me.mOptionQuoteRow.Initialize(tenor, price2, mApplication.GetServerTime)
        Dim optionQuoteRange As FxBPricesInterfaces.IOptionQuoteRange
        Dim firstOptionQuote As FxBPricesInterfaces.IOptionQuote
        Dim lastOptionQuote As FxBPricesInterfaces.IOptionQuote

        'Now setting the strike to be atm rather than first generated row
        NumericUpDownStrike.Increment = mOptionQuoteRow.strikeIncrement
        ' The strike step comes from mOptionQuoteRow after it is initialized with the tenor, the
        ' current price and the server time; the decimals come from the passed price's symbol. The
        ' range is reset wide before it is narrowed.
        NumericUpDownStrike.DecimalPlaces = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(price.Symbol)
        NumericUpDownStrike.Maximum = mMAX_VALUE
        NumericUpDownStrike.Minimum = 0

        'We don't generate tenor options from 'ab-initio'- that's for RFQ prval purposes
        'Should we intead only be generating strikes for existing tenor options?
        If mOperation = Models.PTOrderOperationType.Close Then
            ToolTip.SetToolTip(Me.NumericUpDownStrike, "")
        Else
            optionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(opType, tenor, price2)
            firstOptionQuote = optionQuoteRange(Me.mOptionQuoteRow.firstRow + 1)
            lastOptionQuote = optionQuoteRange(Me.mOptionQuoteRow.lastRow + 1)

            Dim minStrike As Decimal = CDec(firstOptionQuote.StrikePrice)
            Dim maxStrike As Decimal = CDec(lastOptionQuote.StrikePrice)
            Dim msg As String = mStrings.GetValue("ttip.flex.strikes.allowed")

            ' A product change moves the strike to the at-the-money quote. Otherwise the strike is
            ' snapped down onto the grid that starts at minStrike: with minStrike 1.10, step 0.05
            ' and value 1.23, v is 0.13, the remainder 0.03 is non-zero, Floor(2.6) is 2, and the
            ' value becomes 1.20.
            If productChanged Then
                NumericUpDownStrike.Value = _
                    CDec(optionQuoteRange.item(optionQuoteRange.AtTheMoneyIndex).StrikePrice)
            Else
                Dim v As Decimal = NumericUpDownStrike.Value - minStrike
                If v Mod NumericUpDownStrike.Increment <> 0 Then
                    Dim i As Integer = Math.Floor(v / NumericUpDownStrike.Increment)
                    NumericUpDownStrike.Value = minStrike + i * NumericUpDownStrike.Increment
                End If
            End If

            'disable flex strikes for earlier expiries as they're STRIP ATM options
            Dim minSizeForFlexStrikes As Integer

            ' With the ANY_STRIKE_PRICE_VALID setting at 0 or less, or a total quantity below it,
            ' the strike is bounded to the generated rows and the tooltip shows that range. For
            ' example, with a threshold of 1000 and a quantity of 500, the strike is bounded;
            ' larger orders keep 0..mMAX_VALUE and the generic tooltip.
            minSizeForFlexStrikes = GetIntConfigurationValue(CInt(mDefaultPerson), "PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID", 0)
            ' A group order form keeps its own mMinSize instead of this ticket's total quantity.
            If Not mIsGroupOrderForm Then mMinSize = GetTotalQuantity()
            If minSizeForFlexStrikes <= 0 OrElse mMinSize < minSizeForFlexStrikes Then
                NumericUpDownStrike.Minimum = minStrike
                NumericUpDownStrike.Maximum = maxStrike
                msg = Utilities.Format.FormatPrice(CDbl(minStrike), product, False) & " -> " & Utilities.Format.FormatPrice(CDbl(maxStrike), product, False)
            End If
            ToolTip.SetToolTip(Me.NumericUpDownStrike, String.Format("[{0}]", msg))
        End If
        ' The limit box takes the strike box's decimal places and its matching step.
        SetLimitIncrement(NumericUpDownStrike.DecimalPlaces, NumericUpDownLimit)
    End Sub

    Private Function GetContractSize(ByVal accountNumber As String) As Long
        Return Main.Main.ptApplication.GetContractSize(accountNumber, product)
    End Function

    Private Function GetTotalQuantity() As Long
        Return GetTotalQuantityForPosition(mOpenPosition, NumericUpDownSize.Value)
    End Function

    Private Function GetTotalQuantityForPosition( _
                             ByRef openPos As BridgeTraderInterfaces.IBTOpenPosition, _
                             ByVal lotSize As Long) As Long
        ' The selected person is used as the account number.
        Return GetTotalQuantityForPosition(mAccountManager.SelectedPerson, openPos, lotSize)
    End Function

    Protected Function GetTotalQuantityForPosition( _
                  ByVal accountNumber As String, _
                  ByRef openPos As BridgeTraderInterfaces.IBTOpenPosition, _
                  ByVal lotSize As Long) As Long
        Dim contractSize As Long
        Dim retVal As Long = -1

        ' Close with a position multiplies the position's contract size by the lots. A position
        ' flagged isClose takes its contract size from the bridge account's position by number,
        ' and any lookup error leaves -1. Otherwise the account's size for the product is used
        ' when it is non-negative: a size of 100 and 5 lots give 500, while -1 means unknown.
        If mOperation = Models.PTOrderOperationType.Close AndAlso Not openPos Is Nothing Then
            retVal = CLng(openPos.ContractSize) * lotSize
        ElseIf Not openPos Is Nothing AndAlso openPos.isClose Then
            Try
                retVal = CLng(mApplication.bridgeTrader.Accounts.GetAccount(openPos.AccountNumber). _
                             OpenPositionByPositionNumber(openPos.PositionNumber).ContractSize) * lotSize
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "GetTotalQuantityForPosition")
            End Try
        Else
            contractSize = GetContractSize(accountNumber)
            If contractSize >= 0 Then
                retVal = contractSize * lotSize
            End If
        End If

        Return retVal
    End Function

End Class

End Namespace
