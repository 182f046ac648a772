' Reports the outcome of placed orders on the order form and keeps its price-dependent controls in
' step. UpdateWithProcessOrderFormResults turns the order's results into one status line. The
' BTLPlaceOrderStatus handler works out side, quantity and requested price from the sent orders
' and hands them to CheckForPriceAlerts. Both read and clear the shared mOperation and
' mOpenPosition state and can end in ResetForm. The contingent checkbox handler resizes the type
' group box, lays out the controls below it and resizes the host window, while
' FillNumericUpDownContingent seeds contingent prices and fills their time-in-force lists through
' FillExtCombos.
Imports PTModels.Models.Application
Imports System
Imports System.Collections.Generic
Imports BridgeTraderInterfaces
Imports PTModels
Imports PTModels.Models
Imports PTModels.Models.Extensions
Imports ChartFX.WinForms.Instructions
Imports PTModels.Models.LinqExtensions
Imports ProTrader.Extensions.Linq
Imports ProTrader.Utilities
Imports ProTrader.Controls


Namespace Forms

    Partial Public Class PTFormOrder : Inherits Forms.PTFormPrices : Implements Base.IOrderForm

#Region "Declares"

#End Region

#Region "Update"

        ''' <summary>
        ''' Turns the results stored on mOrder into a status message and restores the form's
        ''' defaults. On a single-order form each success overwrites the status, so the last success
        ''' is what remains, while the first failure writes its error and exits. Group forms defer
        ''' to UpdateGroupOrderGrid instead. The Finally block runs ResetForm on every path,
        ''' including the early Exit Sub returns.
        ''' </summary>
        Private Sub UpdateWithProcessOrderFormResults(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderQty As Long, ByVal reqPrice As Double)

            Try
                ' sText stays empty for plain Market orders, so their status carries only the
                ' settled message and transaction number.
                Dim sText As String = ""
                Dim sFailedStatusMessage As String = ""
                Dim sSettledMessage As String = ""


                If mIsGroupOrderForm = False Then

                    For Each result As IOrderResult In mOrder.mOrderResults
                        ' A null entry stops processing with a generic error; the Finally block
                        ' still resets the form.
                        If result Is Nothing Then
                            SetStatus(mStrings.GetValue("error.unknown.order.result"))
                            Exit Sub
                        End If

                        ' A SuccessCode of 1 is the only value treated as success; every other
                        ' code goes to the failure branch.
                        If result.SuccessCode = 1 Then 'SUCCESS Or complete
                            If result.ProcessIndicator = BridgeTraderProcessIndicator.ProcessOrderCancel Then
                                sSettledMessage = mStrings.GetValue("status.order.sucess.cancelled")
                            Else
                                sSettledMessage = mStrings.GetValue("status.order.sucess.processed")
                                ' The cached position is dropped only after a close for exactly
                                ' its quantity; closing 5 of a 10-lot position leaves
                                ' mOpenPosition set.
                                If (Not mOpenPosition Is Nothing AndAlso mOpenPosition.Quantity = orderQty) And mOperation = PTOrderOperationType.Close Then
                                    mOpenPosition = Nothing
                                End If
                            End If
                            ' Pending order types report the price the user asked for. The ElseIf
                            ' runs only for Market or MarketClose, so its extra test leaves just
                            ' MarketClose, which reports the settled price; Market adds no price
                            ' text.
                            If (mOrderType <> BridgeTraderOrderType.Market AndAlso mOrderType <> BridgeTraderOrderType.MarketClose) Then
                                sText = mStrings.GetValue("lbl.order.form.requested") & " " & mStrings.GetValue("lbl.at.symbol") & " " & Utilities.Format.FormatPrice(reqPrice, product, False)
                            ElseIf mOrderType <> BridgeTraderOrderType.Market Then
                                sText = mStrings.GetValue("lbl.order.form.filled") & " " & mStrings.GetValue("lbl.at.symbol") & " " & Utilities.Format.FormatPrice(result.SettledPrice, product, False)
                            End If

                            SetStatus(sSettledMessage & " (" & result.TransactionNumber.ToString & ") " & sText)
                        Else
                            ' The failure template takes the specific reason as {0}. Each failure
                            ' branch ends in Exit Sub, so the defaults block further down runs
                            ' only after successes or group updates.
                            Dim sFailedMessage As String = mStrings.GetValue("error.order.failed") & " ({0})"
                            If result.SuccessCode = 85 Then
                                sFailedStatusMessage = mStrings.GetValue("error.trading.is.disabled")
                            ElseIf result.SuccessCode = 2 Then
                                If mOrderType <> BridgeTraderOrderType.Market Then
                                    sFailedStatusMessage = mStrings.GetValue("error.invalid.stop.limit.price")
                                    Dim bIsBuy As Boolean = (buyOrSell = BridgeTraderBuyIndicator.Buy)
                                    ' For a rejected non-Market order, the result's SettledPrice
                                    ' is passed to ValidStopLimit together with the limit spinner,
                                    ' side and current operation.
                                    ValidStopLimit(mOrderType, bIsBuy, result.SettledPrice, NumericUpDownLimit, mOperation, True)
                                Else
                                    sFailedStatusMessage = mStrings.GetValue("error.invalid.price")
                                End If
                            ElseIf result.ProcessIndicator = BridgeTraderProcessIndicator.ProcessCloseComplete Then
                                sFailedStatusMessage = mStrings.GetValue("error.cannot.cancel.pending.already.filled")
                            ElseIf result.ProcessIndicator = BridgeTraderProcessIndicator.ProcessCashComplete Then
                                sFailedStatusMessage = mStrings.GetValue("error.cannot.place.unmatched.cash.transaction")
                            ElseIf result.SuccessCode = 58 Then
                                sFailedStatusMessage = mStrings.GetValue("error.settings.updated")
                            Else
                                ' Any other code is cast to PTActivitySuccessEnum and turned into
                                ' text by PTOrder.ResultToString; for gkOrderConfigBadValue the
                                ' generic failure prefix is dropped and that text is shown alone.
                                sFailedStatusMessage = Base.PTOrder.ResultToString(CType(result.SuccessCode, Base.PTOrder.PTActivitySuccessEnum), mStrings)
                                If (result.SuccessCode = Base.PTOrder.PTActivitySuccessEnum.gkOrderConfigBadValue) Then sFailedMessage = "{0}"
                            End If
                            sSettledMessage = String.Format(sFailedMessage, sFailedStatusMessage)

                            SetStatus(sSettledMessage)
                            Exit Sub
                        End If
                    Next
                Else
                    ' Group forms disable the buy and sell buttons and let UpdateGroupOrderGrid
                    ' report success. The cached position is cleared only when a close or cancel
                    ' updated the grid; the base UpdateGroupOrderGrid returns False, so without an
                    ' override the position is kept.
                    mEnableBuySellButtons = False
                    Dim updateOK As Boolean = False
                    updateOK = UpdateGroupOrderGrid(mOrder, buyOrSell)
                    If (mOperation = PTOrderOperationType.Close Or mOperation = PTOrderOperationType.Cancel) And updateOK Then mOpenPosition = Nothing
                End If


                'default call put and cash button
                If (mOperation <> PTOrderOperationType.Close) And (mOperation <> PTOrderOperationType.Cancel) Then

                    ' Reached when the operation was neither close nor cancel: the form returns to
                    ' open mode and the call, put and cash buttons follow the current user's
                    ' trading permissions.
                    mOperation = PTOrderOperationType.Open
                    RadioButtonCall.Enabled = Base.PTUser.currentUser.AllowOptionTrading
                    RadioButtonPut.Enabled = Base.PTUser.currentUser.AllowOptionTrading
                    RadioButtonCash.Enabled = Base.PTUser.currentUser.AllowCashTrading

                    If mIsGroupOrderForm = False Then
                        ' Single-order forms refill the size from the account's trading defaults;
                        ' group forms keep their sizes.
                        NumericUpDownSize.Value = mUserAcc.tradingDefaults.orderSize
                    End If
                End If
            Finally
                ' There is no Catch, so an exception from the Try still propagates to the caller,
                ' but only after the form is reset.
                ResetForm()
            End Try
        End Sub
        ''' <summary>
        ''' Base version returns False, which keeps UpdateWithProcessOrderFormResults from clearing
        ''' mOpenPosition. ByRef lets an override replace the caller's order reference.
        ''' </summary>
        Protected Overridable Function UpdateGroupOrderGrid(ByRef objOrder As Base.PTOrder, buyOrSell As BridgeTraderBuyIndicator) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Handles mOrder's place-order status. With no exception message it derives the side,
        ''' quantity and requested price of what was sent and passes them to CheckForPriceAlerts;
        ''' otherwise the message is shown through AlertException. The form is reset only when the
        ''' sent orders were a single cancel or a group cancel.
        ''' </summary>
        Private Sub mOrder_BTLPlaceOrderStatus(ByVal sender As Object, ByVal e As Base.PTOrder.BTLPlaceOrderStatusEventArgs) Handles mOrder.BTLPlaceOrderStatus


            ' Set only on the cancel-only exits, so the Finally block resets the form just for
            ' those; other outcomes leave the form as it is.
            Dim bResetForm As Boolean = False

            Try

                If String.IsNullOrEmpty(e.ExceptionMessage) Then

                    Try

                        Dim buyOrSell As BridgeTraderBuyIndicator = Nothing
                        Dim quantity As Long
                        Dim requestedPrice As Double


                        ' Side defaults to Buy. The branches below switch it to Sell when the
                        ' related position is a buy, and a single open order replaces it with its
                        ' own indicator.
                        buyOrSell = BridgeTraderBuyIndicator.Buy

                        If mOperation = PTOrderOperationType.Cancel Then
                            ' A single IOrderCancel, or a group close recognised by
                            ' PTOrder.IsGroupCancel, ends here with no price alert check; Exit Sub
                            ' still passes through Finally, which resets the form.
                            If e.Orders.Count = 1 AndAlso TypeOf e.Orders(0) Is IOrderCancel Then
                                bResetForm = True
                                Exit Sub
                            End If
                            If TypeOf e.Orders Is IOrdersGroupClose AndAlso Base.PTOrder.IsGroupCancel(CType(e.Orders, IOrdersGroupClose)) Then
                                bResetForm = True
                                Exit Sub
                            End If
                            If Not mOpenPosition Is Nothing AndAlso mOpenPosition.isClose Then
                                ' The side is read from the account's copy of the position, looked
                                ' up by position number, rather than from the cached
                                ' mOpenPosition; a position no longer in the account leaves the
                                ' side at Buy.
                                Dim bp As IBTOpenPosition = Me.mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                                If Not bp Is Nothing AndAlso bp.isBuy Then buyOrSell = BridgeTraderBuyIndicator.Sell
                            End If
                            ' Past the early exits, cancel mode always clears the cached position
                            ' before alerts are checked.
                            mOpenPosition = Nothing
                        Else
                            If Not mOpenPosition Is Nothing AndAlso mOpenPosition.isBuy Then
                                buyOrSell = BridgeTraderBuyIndicator.Sell
                            End If
                        End If


                        ' Only a one-order batch supplies quantity and price; for larger batches
                        ' both stay 0 and the side stays as set above.
                        If e.Orders.Count = 1 AndAlso TypeOf e.Orders(0) Is IOrderOpen Then
                            Dim openOrder As IOrderOpen = CType(e.Orders(0), IOrderOpen)
                            buyOrSell = openOrder.BuyIndicator
                            quantity = openOrder.Quantity
                            requestedPrice = openOrder.RequestedPrice.GetValueOrDefault
                        ElseIf e.Orders.Count = 1 AndAlso TypeOf e.Orders(0) Is IOrderClose Then
                            Dim closeOrder As IOrderClose = CType(e.Orders(0), IOrderClose)
                            ' A close without its own quantity falls back to the cached position's
                            ' quantity, or 0 when there is none; a null quantity against a 3-lot
                            ' position gives 3. In cancel mode the position was cleared above, so
                            ' the fallback there is 0.
                            quantity = closeOrder.Quantity.GetValueOrDefault(If(mOpenPosition Is Nothing, 0, CInt(mOpenPosition.Quantity)))
                            requestedPrice = closeOrder.RequestedPrice.GetValueOrDefault
                        End If

                        CheckForPriceAlerts(e.Orders, buyOrSell, quantity, requestedPrice)

                    Catch ex As Exception
                        ' Errors from the alert check are shown to the user rather than escaping
                        ' the event handler.
                        Me.AlertException(ex)
                    End Try

                Else 'this is an error
                    ' A non-empty exception message from the order layer is wrapped in an
                    ' Exception so AlertException can display it.
                    Me.AlertException(New Exception(e.ExceptionMessage))
                End If

            Finally
                If bResetForm Then
                    ResetForm()
                End If
            End Try
        End Sub
#End Region

#Region " Setters "
        ''' <summary>
        ''' No-op in this class; a derived form can override it.
        ''' </summary>
        Protected Overridable Sub SaveSizeValues()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Returns Nothing here; order inputs come only from an override.
        ''' </summary>
        Protected Overridable Function GetOrderInputs(ByVal bUsePositionNumber As Boolean, ByVal dblRequestedPrice As Double, ByVal strSymbol As String) As List(Of Base.PTOrder.orderInputs)
            Return Nothing
        End Function
        ''' <summary>
        ''' The base answer is False; an override supplies the real check.
        ''' </summary>
        Protected Overridable Function ValidateGroupOrderQty() As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Keeps the buy and sell captions in step with the limit price for Stop and Limit order
        ''' types; a limit of 1.2345 gives the stop or limit label, a line break, the at symbol and
        ''' 1.2345. Other types leave the captions unchanged, and nothing happens while no order
        ''' type is selected.
        ''' </summary>
        Private Sub NumericUpDownLimit_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownLimit.ValueChanged
            If Not cboOrderType.SelectedItem Is Nothing Then
                Dim ordertype As BridgeTraderOrderType = CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject
                Dim cboOrderTypeExtItems = cboOrderTypeExt.Items
                Select Case ordertype
                    Case BridgeTraderOrderType.Stop
                        ButtonSell.Text = mStrings.GetValue("button.sell.stop") & vbCrLf & mAtSymbol & "  " & NumericUpDownLimit.Value
                        ButtonBuy.Text = mStrings.GetValue("button.buy.stop") & vbCrLf & mAtSymbol & "  " & NumericUpDownLimit.Value
                    Case BridgeTraderOrderType.Limit
                        ButtonSell.Text = mStrings.GetValue("button.sell.limit") & vbCrLf & mAtSymbol & "  " & NumericUpDownLimit.Value
                        ButtonBuy.Text = mStrings.GetValue("button.buy.limit") & vbCrLf & mAtSymbol & "  " & NumericUpDownLimit.Value
                End Select
            End If
        End Sub

        Private Sub NumericUpDownLimit_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownLimit.Validated
            ' Validation reruns the caption update, so a value typed in and committed also
            ' refreshes the buttons.
            NumericUpDownLimit_ValueChanged(sender, e)
        End Sub

        ''' <summary>
        ''' Grows or shrinks the type group box by 90 pixels to show or hide the contingent fields,
        ''' then stacks the buttons, commission labels and status below it. Both contingent legs
        ''' follow the main checkbox, and prices are filled only when it is turned on.
        ''' </summary>
        Protected Overridable Sub CheckBoxContingent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxContingent.Click

            Dim actualHeight As Integer
            Dim actualAccountHeight As Integer

            If CheckBoxContingent.Checked = True Then
                GroupBoxType.Height += 90
                CheckBoxContingentStop.Checked = True
                CheckBoxContingentLimit.Checked = True

                FillNumericUpDownContingent()
            Else
                GroupBoxType.Height -= 90
                CheckBoxContingentStop.Checked = False
                CheckBoxContingentLimit.Checked = False
            End If

            ' Each row starts one ControlVerticalMargin below the previous one, and a row's height
            ' is that of its tallest control.
            actualHeight = GroupBoxType.Top + GroupBoxType.Height + ControlVerticalMargin

            ButtonSell.Top = actualHeight
            ButtonBuy.Top = actualHeight
            ButtonDismiss.Top = actualHeight

            actualHeight += Math.Max(ButtonDismiss.Height, Math.Max(ButtonSell.Height, ButtonBuy.Height)) + ControlVerticalMargin

            If LabelCommissionSell.Visible OrElse LabelCommissionBuy.Visible Then

                LabelCommissionSell.Top = actualHeight
                LabelCommissionBuy.Top = actualHeight

                actualHeight += Math.Max(LabelCommissionSell.Height, LabelCommissionBuy.Height) + ControlVerticalMargin

            End If


            ' The status label and account panel count toward the window height only when visible.
            Dim statusHeight As Integer = 0
            If LabelStatus.Visible Then statusHeight = LabelStatus.Height


            If PanelAccount.Visible Then
                actualAccountHeight = PanelAccount.Height + ControlVerticalMargin + actualHeight + statusHeight
            Else
                actualAccountHeight = actualHeight + statusHeight
            End If

            ' A docked form resizes its floating parent window, and only when that window and its
            ' tab strip exist. A plain form sets its own client height, which leaves out the
            ' account panel and status label.
            If Not Me.Tag Is Nothing AndAlso TypeOf (Me.Tag) Is FormSettings Then
                Dim fs As FormSettings = CType(Me.Tag, FormSettings)
                If Not fs.AssociatedDockWindow Is Nothing Then
                    If Not fs.AssociatedDockWindow.FloatingParent Is Nothing Then
                        If Not fs.AssociatedDockWindow.TabStrip Is Nothing Then
                            fs.AssociatedDockWindow.FloatingParent.ClientSize = New Size(fs.AssociatedDockWindow.FloatingParent.ClientSize.Width, actualAccountHeight)
                        End If
                    End If
                End If
            Else
                Me.ClientSize = New Size(Me.ClientSize.Width, actualHeight)
            End If
        End Sub
        ''' <summary>
        ''' Builds the time-in-force choices for a stop, limit or market-close control from the
        ''' user's ALLOW_POSITION_TYPES configuration string. Each allowed order type, tested by
        ''' whether its numeric value appears as text in the string, adds its matching choice.
        ''' Nothing changes while no product is set.
        ''' </summary>
        Private Sub FillExtCombos(ByVal orderType As BridgeTraderOrderType, ByVal ordTypeControl As PTStylableLookUpEdit)
            Dim sGoodTilCancel As String = mStrings.GetValue("lbl.order.good.until.cancel")
            Dim sEndOfDay As String = mStrings.GetValue("lbl.order.end.of.day")
            Dim sGoodToWeek As String = mStrings.GetValue("lbl.order.good.to.week")
            Dim sMarket As String = mStrings.GetValue("lbl.order.market")


            If Not String.IsNullOrEmpty(product) Then
                Dim ltiLst As New List(Of PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce))
                Dim str As String = ProTrader.Main.Main.ptApplication.bridgeTrader.RemotingClient.Configuration.GetConfigurationString(CInt(ProTrader.Main.Main.ptApplication.bridgeTrader.UserID), "", "PRODUCT_SETTINGS", "ALLOW_POSITION_TYPES", "")
                With ltiLst

                    If orderType = BridgeTraderOrderType.Stop Then
                        If str.Contains(CStr(BridgeTraderOrderType.Stop)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodTilCancel, sGoodTilCancel))
                        End If
                        If str.Contains(CStr(BridgeTraderOrderType.StopCloseToday)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodTilEndOfDay, sEndOfDay))
                        End If

                        If str.Contains(CStr(BridgeTraderOrderType.StopWeek)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, sGoodToWeek))
                        End If

                    ElseIf orderType = BridgeTraderOrderType.Limit Then
                        If str.Contains(CStr(BridgeTraderOrderType.Limit)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodTilCancel, sGoodTilCancel))
                        End If

                        If str.Contains(CStr(BridgeTraderOrderType.LimitCloseToday)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodTilEndOfDay, sEndOfDay))
                        End If
                        If str.Contains(CStr(BridgeTraderOrderType.LimitWeek)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, sGoodToWeek))
                        End If

                    ElseIf orderType = BridgeTraderOrderType.MarketClose Then
                        If str.Contains(CStr(10)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.Market, sMarket))
                        End If
                        If str.Contains(CStr(BridgeTraderOrderType.MarketClose)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodTilCancel, sGoodTilCancel))
                        End If
                        If str.Contains(CStr(BridgeTraderOrderType.Day)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodTilEndOfDay, sEndOfDay))
                        End If

                        If str.Contains(CStr(BridgeTraderOrderType.Week)) Then
                            .Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, sGoodToWeek))
                        End If

                    End If
                End With

                Dim iIndex As Integer = -1
                ' Market gets index -1 so nothing is pre-selected; every other type pre-selects
                ' the first entry.
                If (Not orderType = BridgeTraderOrderType.Market) Then
                    iIndex = 0
                End If
                PTListItem(Of BridgeTraderTimeInForce).SetControl(ordTypeControl, ltiLst, iIndex)
            End If

        End Sub

        ''' <summary>
        ''' Seeds the contingent stop and limit spinners from a base price, then refills both legs'
        ''' time-in-force lists. Both prices come from GetStopLimitValue treated as close orders,
        ''' and each spinner gets the symbol's decimal increment before its value is set. Nothing
        ''' happens without a selected order type.
        ''' </summary>
        Private Sub FillNumericUpDownContingent()
            If cboOrderType.Items.Count <> 0 AndAlso (Not cboOrderType.SelectedItem Is Nothing) Then
                Dim dblLimit As Double
                Dim fillPriceFlag As Boolean
                Dim ordertype As BridgeTraderOrderType
                Dim stoplimit As Double

                ordertype = CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject

                ' The price to be used is the limit if present, or the current bid if available
                If ordertype = BridgeTraderOrderType.Stop Or ordertype = BridgeTraderOrderType.Limit Then
                    dblLimit = NumericUpDownLimit.Value
                Else
                    ' Other order types use the displayed fill price for the current side.
                    dblLimit = GetDisplayedFillPrice(IsBuy, fillPriceFlag)
                End If


                If Not String.IsNullOrEmpty(product) And CheckBoxContingent.Checked Then
                    stoplimit = GetStopLimitValue(dblLimit, product, BridgeTraderOrderType.Stop, PTOrderOperationType.Close)
                    SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product), NumericUpDownContStop)
                    NumericUpDownContStop.Value = New Decimal(stoplimit)

                    stoplimit = GetStopLimitValue(dblLimit, product, BridgeTraderOrderType.Limit, PTOrderOperationType.Close)
                    SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product), NumericUpDownContLimit)
                    NumericUpDownContLimit.Value = New Decimal(stoplimit)

                    ' Both legs' lists are rebuilt on every call, using the same configuration
                    ' rules as the main order.
                    FillExtCombos(BridgeTraderOrderType.Stop, cboOrderTypeContStopExt)
                    FillExtCombos(BridgeTraderOrderType.Limit, cboOrderTypeContLimitExt)

                End If
            End If
        End Sub

#End Region

#Region " Getters "

        Private Delegate Function GetSelectedLookUpItemDelegate(ByVal edit As PTStylableLookUpEdit) As Object

        ''' <summary>
        ''' Returns the edit's current selection.
        ''' </summary>
        Private Function GetSelectedLookUpItem(ByVal edit As PTStylableLookUpEdit) As Object
            Return edit.SelectedItem
        End Function

#End Region

#Region "Update Strikes"

        ''' <summary>
        ''' A price configuration change is handled as a strike update.
        ''' </summary>
        Protected Overrides Sub PriceConfigChange()
            UpdateStrikesOnConfigChange()
        End Sub

        Protected Sub UpdateStrikesOnConfigChange()
            ' The flag is set before UpdatePrice runs with no price, so that call sees a strike
            ' update requested.
            mUpdateStrikeParam = True
            UpdatePrice(Nothing, False, False)
        End Sub

#End Region

        ''' <summary>
        ''' Opens the form in the workspace type matching its mode: the group order window for group
        ''' forms, the ordinary order window otherwise.
        ''' </summary>
        Private Sub DisplayForm() Implements Base.IOrderForm.DisplayForm
            If mIsGroupOrderForm Then
                ProTrader.Main.Main.mainForm.OpenPTFormInWorkspace(Me, GetType(workspace.PTWorkspaceWinGroupOrder))
            Else
                ProTrader.Main.Main.mainForm.OpenPTFormInWorkspace(Me, GetType(workspace.PTWorkspaceWinOrder))
            End If
        End Sub

        Private Delegate Sub clearComboExpiryDelegate()

        Private Delegate Sub dlgSetNumericUpDownSizeCtrl(ByRef openPosition As IBTOpenPosition)
        Private Delegate Sub UpdateSellTextDelegate(ByVal sellText As String)
        Private Delegate Sub UpdateBuyTextDelegate(ByVal buyText As String)
        Private Delegate Sub UpdateExpiryDelegate()
        Private Delegate Sub dlgUpdateStrike(ByRef price As FxBPricesInterfaces.IPrices, ByVal productChanged As Boolean)
    End Class
End Namespace
