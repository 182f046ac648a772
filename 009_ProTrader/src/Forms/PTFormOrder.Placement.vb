' Validates an order ticket, builds the order request from the form's controls and sends it as a
' new, closing or changed order through mOrder, then handles a price-change alert from the result.
' ValidOrder must run before PlaceAnOrder: in this file it alone sets mCommission, mFill,
' mOrderType and mTimeInForce, which GetOrderInputData and ProcessOrderForm read later. ValidOrder
' calls ValidStopLimit for the main limit or stop price and for each contingent price.
' PlaceAnOrder gathers the inputs through GetOrderInputData and hands them to ProcessOrderForm,
' which chooses the order call from mOperation. CheckForPriceAlerts reads the first order result
' and can start a non-modal resubmit question whose answer arrives in
' OnPriceChangeAlertConfirmResult.
Option Explicit On

Imports ProTrader.Controls
Imports ProTrader.Base
Imports ProTrader.Utilities
Imports ProTrader.Models
Imports ProTrader.Main
Imports FxBPricesInterfaces
Imports FxBPricesInterfaces.Constants
Imports BridgeTraderInterfaces
Imports TELTABEXFormControlLib

Namespace Forms
    Partial Public Class PTFormOrder
        Inherits PTFormPrices
        Implements IOrderForm


        '---------------------------------------------------------------------------------------------------
        Protected Function ValidOrder(ByVal isAbuy As Boolean) As Boolean
            ' Runs the checks in a fixed order and returns False at the first failure, after
            ' showing a localized error and focusing the control at fault. The fields it sets on
            ' the way are later read when the order is built and sent.
            Dim diff, minValue, maxValue As Double
            Dim message As String = ""

            ' The account is required only when the selector is both visible and enabled. Group
            ' tickets and fixed-account tickets skip this check.
            If AccountSelector.Visible And AccountSelector.Enabled AndAlso mAccountManager.SelectedPerson = "" Then
                mMsgBox.ErrorMsg("error.value.is.required")
                AccountSelector.Focus()
                Return False
            End If

            ' -1 is the value left when no directed commission is entered. It is passed on
            ' unchanged to OpenOrder and CloseOrder in ProcessOrderForm.
            mCommission = -1
            If CheckBoxCommission.Visible And CheckBoxCommission.Checked Then
                ' The trimmed text is written back to the box, so the user sees the same value
                ' that is checked.
                TextBoxCommission.Text = TextBoxCommission.Text.Trim()
                If TextBoxCommission.Text = "" Then
                    mMsgBox.ErrorMsg("error.value.is.required")
                    TextBoxCommission.Focus()
                    Return False
                ElseIf Not IsNumeric(TextBoxCommission.Text) Then
                    mMsgBox.ErrorMsg("error.invalid.value")
                    TextBoxCommission.Focus()
                    Return False
                Else
                    ' A numeric entry must lie between 0 and mApplication.maxCommission inclusive.
                    ' For example, with a maximum of 50, both 0 and 50 pass and 50.01 is rejected,
                    ' with the maximum shown in the message.
                    mCommission = StrToDouble(TextBoxCommission.Text)
                    If mCommission < 0 Then
                        mMsgBox.ErrorMsg("error.invalid.value")
                        TextBoxCommission.Focus()
                        Return False
                    ElseIf mCommission > mApplication.maxCommission Then
                        mMsgBox.ErrorMsg("error.value.greater.than.max.allowed", (" (" & FormatNonPriceValue(mApplication.maxCommission) & ")"))
                        TextBoxCommission.Focus()
                        Return False
                    End If
                End If
            End If

            If Not mIsGroupOrderForm Then
                ' A single-account ticket rejects a size of 0. When QuantityLimit is positive it
                ' also rejects any size above that limit. A QuantityLimit of 0 or less means there
                ' is no upper cap.
                If NumericUpDownSize.Value = 0 Or (mApplication.QuantityLimit > 0 And NumericUpDownSize.Value > mApplication.QuantityLimit) Then
                    mMsgBox.ErrorMsg("error.invalid.quantity")
                    NumericUpDownSize.Focus()
                    Return False
                End If
            Else
                ' Group tickets check their quantities with ValidateGroupOrderQty instead of the
                ' single size control, but any error is still reported on NumericUpDownSize.
                If Not ValidateGroupOrderQty() Then
                    mMsgBox.ErrorMsg("error.invalid.quantity")
                    NumericUpDownSize.Focus()
                    Return False
                End If
            End If


            ' a closing quantity may not exceed the open position
            If mOperation = PTOrderOperationType.close Then
                ' For example, with an open position of 10, a close of 10 passes and a close of 11
                ' is rejected.
                If NumericUpDownSize.Value > mOpenPosition.Quantity Then
                    mMsgBox.ErrorMsg("error.invalid.quantity")
                    NumericUpDownSize.Focus()
                    Return False
                End If
            End If

            Dim mPriceAsked As Boolean

            ' mPriceAsked is a local variable handed to GetDisplayedFillPrice. It is read further
            ' down, together with a zero fill, to reject the order.
            mFill = GetDisplayedFillPrice(isAbuy, mPriceAsked)

            Dim personText As String
            ' The person number used for the configuration lookup is the trader's user id on a
            ' group ticket and the selected account otherwise.
            If mIsGroupOrderForm Then
                personText = Main.ptApplication.bridgeTrader.UserID
            Else
                personText = mAccountManager.SelectedPerson
            End If

            Dim number As Integer
            ' An account text that does not parse as an integer falls back to the trader's user
            ' id, so the lookup always has a number.
            If Not Integer.TryParse(personText, number) Then
                number = CInt(Main.ptApplication.bridgeTrader.UserID)
            End If
            ' This setting is read per person and per product long name. A value of 0, which is
            ' also the default, keeps the strike band check switched on for every size.
            Dim ANY_STRIKE_PRICE_VALID As Integer = GetIntConfigurationValue(number, "PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID", 0)
            Dim NoLimitStrikeChoice As Boolean = False
            If Not mIsGroupOrderForm Then
                ' On a group ticket mMinSize is not recomputed here and keeps whatever value it
                ' already holds.
                mMinSize = GetTotalQuantity()
            End If
            ' For example, with a threshold of 100 and a total quantity of 150,
            ' NoLimitStrikeChoice becomes True and the strike band check below is skipped.
            If ANY_STRIKE_PRICE_VALID > 0 Then
                If mMinSize >= ANY_STRIKE_PRICE_VALID Then NoLimitStrikeChoice = True
            End If
            ' The band check applies only to new or changed option orders. Closing orders,
            ' non-options and large orders that cleared the threshold above skip it.
            If Not NoLimitStrikeChoice And IsOption And Not mOperation = PTOrderOperationType.close Then
                Dim cp As ICompanyPrices = mApplication.GetCurrentPrice(product)
                Dim tenor As String = CType(cboTenor.SelectedItem, PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor

                ' diff is the strike step configured for this product and tenor. Every band limit
                ' below is a whole multiple of it.
                diff = mApplication.GetCurrentPricesSettings(cp, tenor).SettingsData(SettingValueTypes.strikeStep)

                ' The first price in PriceData is rounded to the nearest strike step to give the
                ' band centre. For example, a price of 100.3 with a step of 0.5 gives 200.6, which
                ' rounds to 201, so the centre is 100.5.
                minValue = CInt(Math.Round(cp.Prices.PriceData(0) / diff, 0)) * diff

                ' A put band starts 39 steps below the centre and a call band starts 19 steps
                ' below it. With centre 100.5 and step 0.5, the put minimum is 81.0 and the call
                ' minimum is 91.0.
                If RadioButtonPut.Checked Then
                    minValue = minValue - (diff * 40) + diff
                Else
                    minValue = minValue - (diff * 20) + diff
                End If

                ' The band always covers 60 strikes, from the minimum to 59 steps above it. That
                ' gives 81.0 to 110.5 for the put example and 91.0 to 120.5 for the call example.
                maxValue = minValue + (diff * 59)

                ' Both sides are rounded to 4 places before comparing, so that binary noise
                ' between the Decimal control value and the computed Double does not push an
                ' on-band strike out. The message names only the limit that was crossed.
                If CDbl(Math.Round(NumericUpDownStrike.Value, 4)) < Math.Round(minValue, 4) Or CDbl(Math.Round(NumericUpDownStrike.Value, 4)) > Math.Round(maxValue, 4) Then
                    If CDbl(Math.Round(NumericUpDownStrike.Value, 4)) < Math.Round(minValue, 4) Then
                        message = mStrings.GetValue("lbl.minimum") & " " & FormatPrice(minValue, product, False)
                    Else
                        message = mStrings.GetValue("lbl.maximum") & " " & FormatPrice(maxValue, product, False)
                    End If
                    mMsgBox.ErrorMsg("error.invalid.strike", message)
                    NumericUpDownStrike.Focus()
                    Return False
                End If
            End If

            ' A zero fill is rejected when mPriceAsked is set on a non-closing order. A zero fill
            ' on a cash ticket is reported as a technical error instead.
            If mFill = 0 And mPriceAsked And Not mOperation = PTOrderOperationType.close Then
                mMsgBox.ErrorMsg("error.invalid.strike", message)
                NumericUpDownStrike.Focus()
                Return False
            ElseIf mFill = 0 And RadioButtonCash.Checked Then
                mMsgBox.ErrorMsg("error.technical.difficulties")
                Return False
            End If

            ' price validations including price alerts performed on server side

            mOrderType = CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject

            ' Market orders are always sent as day orders. Other order types take their time in
            ' force from the extension combo and fail validation if nothing is selected there.
            If mOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.market Then
                mTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.day
            Else
                If cboOrderTypeExt.SelectedItem IsNot Nothing Then
                    mTimeInForce = CType(cboOrderTypeExt.SelectedItem, PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce)).valueObject
                Else
                    mMsgBox.ErrorMsg("error.invalid.value", message)
                    Return False
                End If
            End If

            Dim reqPrice As Double

            ' Only limit and stop-limit orders use the typed limit price. That price is checked
            ' against the fill and becomes the reference for the contingent checks. All other
            ' order types use the fill itself.
            If mOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit OrElse mOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.limit Then
                If Not ValidStopLimit(mOrderType, isAbuy, mFill, NumericUpDownLimit, mOperation) Then Return False
                reqPrice = NumericUpDownLimit.Value
            Else
                reqPrice = mFill
            End If

            ' Contingent stop and limit orders are on the opposite side and are checked against
            ' reqPrice. Passing change reads mOpenPosition.isOpen on a ticket that holds a position:
            ' it picks the new-order rules when that position is open and the trigger band
            ' otherwise. A new ticket's contingent orders take the new-order rules.
            If CheckBoxContingent.Checked Then
                If CheckBoxContingentStop.Checked Then
                    ' Each contingent leg is checked as the opposite side, with change as the
                    ' operation. A contingent stop on a buy is therefore checked as a sell stop
                    ' against reqPrice.
                    If Not ValidStopLimit(BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit, Not isAbuy, reqPrice, NumericUpDownContStop, PTOrderOperationType.change) Then Return False
                End If
                If CheckBoxContingentLimit.Checked Then
                    If Not ValidStopLimit(BridgeTraderInterfaces.BridgeTraderOrderType.limit, Not isAbuy, reqPrice, NumericUpDownContLimit, PTOrderOperationType.change) Then Return False
                End If
            End If

            Return True
        End Function

        '--------------------------------------------------------------------------------------------------------------------------------
        Private Function GetIntConfigurationValue(ByVal personNumber As Integer, ByVal category As String, ByVal tag As String, ByVal defaultValue As Integer) As Integer
            Return CType(Main.ptApplication.BTRemotingClient, BTRemotingClient).Configuration().GetConfigurationInt(personNumber, Models.Application.ApplicationModel.SymbolLongName(product), category, tag, defaultValue)
        End Function

        '---------------------------------------------------------------------------------------------------
        Private Function ValidStopLimit(ByVal orderType As BridgeTraderInterfaces.BridgeTraderOrderType, ByVal isAbuy As Boolean, ByVal dblFill As Double, ByVal numericUpDownControl As NumericUpDown, ByVal operationType As PTOrderOperationType, Optional ByVal displayMessage As Boolean = True) As Boolean
            ' Checks a stop or limit price in numericUpDownControl against dblFill. For closes and
            ' for changes of a non-open position it also checks the size against what the position
            ' still allows. Every failure path sets stop_limit_range and leaves through Exit
            ' Function, so the Finally block shows that text and sets focus.
            Dim stop_limit_range As String = ""
            Dim isSell As Boolean = Not isAbuy
            Dim validStoLMP As Double
            Dim validLtoMP As Double
            Dim cp As ICompanyPrices
            Dim result As Boolean
            Dim focusToSize As Boolean = True

            Try
                ' A price of 0 never passes, whatever the order type or side.
                If numericUpDownControl.Value = 0 Then
                    stop_limit_range = mStrings.GetValue("error.invalid.stop.limit.price")
                    result = False
                    Exit Function
                End If

                ' For a change, the test below reads mOpenPosition.isOpen where the ticket holds a
                ' position. The close and change branch also needs cp.SettingsModels(0).
                cp = mApplication.GetCurrentPrice(product)

                ' new order, or a change of an order that is not on an open position
                If Not operationType = PTOrderOperationType.close AndAlso Not (operationType = PTOrderOperationType.change AndAlso mOpenPosition IsNot Nothing AndAlso Not mOpenPosition.isOpen) Then

                    ' New-order rules: a sell stop may not be above the fill, a sell limit may not
                    ' be below it, a buy stop may not be below it, and a buy limit may not be
                    ' above it. A price equal to the fill passes all four.
                    If orderType = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit And isSell And numericUpDownControl.Value > dblFill Then
                        stop_limit_range = mStrings.GetValue("lbl.maximum.price") & " " & FormatPrice(dblFill, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    ElseIf orderType = BridgeTraderInterfaces.BridgeTraderOrderType.limit And isSell And numericUpDownControl.Value < dblFill Then
                        stop_limit_range = mStrings.GetValue("lbl.minimum.price") & " " & FormatPrice(dblFill, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    ElseIf orderType = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit And isAbuy And numericUpDownControl.Value < dblFill Then
                        stop_limit_range = mStrings.GetValue("lbl.minimum.price") & " " & FormatPrice(dblFill, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    ElseIf orderType = BridgeTraderInterfaces.BridgeTraderOrderType.limit And isAbuy And numericUpDownControl.Value > dblFill Then
                        stop_limit_range = mStrings.GetValue("lbl.maximum.price") & " " & FormatPrice(dblFill, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    End If
                Else
                    ' The close and change branch widens the rules by the mid-change trigger T on
                    ' each side of the fill. For example, with fill 1.2000 and T 0.0010, sell
                    ' stops and buy limits may be at most 1.1990, while sell limits and buy stops
                    ' must be at least 1.2010.
                    validStoLMP = dblFill - cp.SettingsModels(0).GetSAMData(SAMDataValues.SelectMidchangeTrigger)
                    validLtoMP = dblFill + cp.SettingsModels(0).GetSAMData(SAMDataValues.SelectMidchangeTrigger)

                    Dim closingPos As IBTOpenPosition
                    Dim orderType1 As BridgeTraderInterfaces.BridgeTraderOrderType
                    Dim previousSize As Integer = 0
                    Dim prevLimitSize As Integer = 0

                    ' For a change, the position is looked up again from the account by its
                    ' number, and the quantity of the order being replaced is credited back to the
                    ' matching type. For a close, the ticket's own position is used.
                    If operationType = PTOrderOperationType.change Then
                        orderType1 = mOpenPosition.OrderType
                        closingPos = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)


                        If orderType1 = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit Then
                            previousSize = mOpenPosition.Quantity
                        ElseIf orderType1 = BridgeTraderInterfaces.BridgeTraderOrderType.limit Then
                            prevLimitSize = mOpenPosition.Quantity
                        End If
                    Else
                        closingPos = mOpenPosition
                    End If

                    ' A stop may not cover more than the position's available stop quantity plus
                    ' the order it replaces. For example, with 3 available and a previous stop of
                    ' 2, a size of 5 passes and 6 fails. The test applies only once the position
                    ' has a filled quantity, and it puts focus on the size box.
                    If (closingPos IsNot Nothing AndAlso orderType = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit) AndAlso NumericUpDownSize.Value > closingPos.StopQuantityAvailable + previousSize AndAlso closingPos.Filled > 0 Then
                        focusToSize = False
                        stop_limit_range = mStrings.GetValue("error.invalid.stop.qty.close")
                        result = False
                        Exit Function
                    End If

                    ' The same rule is applied to limit quantity, using LimitQuantityAvailable and
                    ' the replaced limit size.
                    If (closingPos IsNot Nothing AndAlso orderType = BridgeTraderInterfaces.BridgeTraderOrderType.limit) AndAlso NumericUpDownSize.Value > closingPos.LimitQuantityAvailable + prevLimitSize AndAlso closingPos.Filled > 0 Then
                        focusToSize = False
                        stop_limit_range = mStrings.GetValue("error.invalid.limit.qty.close")
                        result = False
                        Exit Function
                    End If

                    ' The four price rules mirror the new-order rules, but are measured against
                    ' fill minus T or fill plus T instead of the fill itself.
                    If orderType = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit And isSell And validStoLMP < numericUpDownControl.Value Then
                        stop_limit_range = mStrings.GetValue("lbl.maximum.price") & " " & FormatPrice(validStoLMP, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    ElseIf orderType = BridgeTraderInterfaces.BridgeTraderOrderType.limit And isSell And validLtoMP > numericUpDownControl.Value Then
                        stop_limit_range = mStrings.GetValue("lbl.minimum.price") & " " & FormatPrice(validLtoMP, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    ElseIf orderType = BridgeTraderInterfaces.BridgeTraderOrderType.stoplimit And isAbuy And validLtoMP > numericUpDownControl.Value Then
                        stop_limit_range = mStrings.GetValue("lbl.minimum.price") & " " & FormatPrice(validLtoMP, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    ElseIf orderType = BridgeTraderInterfaces.BridgeTraderOrderType.limit And isAbuy And validStoLMP < numericUpDownControl.Value Then
                        stop_limit_range = mStrings.GetValue("lbl.maximum.price") & " " & FormatPrice(validStoLMP, product, False) _
                         & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                        result = False
                        Exit Function
                    End If
                End If

                ' result is set to True only when every check has passed. An exception thrown
                ' inside the Try leaves it False, so the Finally block still runs its failure
                ' handling before the exception propagates.
                result = True


            Finally
                ' Every caller in this file relies on the default displayMessage of True, so a
                ' failure always shows its message here.
                If Not result Then
                    If displayMessage Then
                        ' Quantity failures put focus on the size box, if it is enabled. Price
                        ' failures put focus on the price control that was checked.
                        If Not focusToSize Then
                            If NumericUpDownSize.Enabled Then
                                NumericUpDownSize.Focus()
                            End If
                        Else
                            If numericUpDownControl IsNot Nothing AndAlso numericUpDownControl.Enabled Then
                                numericUpDownControl.Focus()
                            End If
                        End If

                        ' The cursor is reset before the error box appears, so the user is not
                        ' left with a wait cursor.
                        Cursor = Cursors.Default
                        mMsgBox.ErrorMsg("", stop_limit_range)
                    End If
                End If
            End Try

            Return result
        End Function

        '---------------------------------------------------------------------------------------------------
        Protected Sub PlaceAnOrder(ByVal buyOrSell As BridgeTraderInterfaces.BridgeTraderBuyIndicator, ByVal orderMethod As PTOrder.orderMethods)
            Dim data As PTOrder.OrderInputData

            ' The form's inputs are first collected into one data object, then sent according to
            ' mOperation.
            data = GetOrderInputData(buyOrSell)

            ProcessOrderForm(data, orderMethod)
        End Sub

        '----------------------------------------------------------------------------------------
        Private Function GetOrderInputData(buyOrSell As BridgeTraderInterfaces.BridgeTraderBuyIndicator) As PTOrder.OrderInputData
            ' The Decimal size is converted implicitly to Integer.
            Dim quantity As Integer = NumericUpDownSize.Value
            Dim contingentstoptif As BridgeTraderInterfaces.BridgeTraderTimeInForce
            Dim contingentstopreqprice As Double
            Dim contingentlimittif As BridgeTraderInterfaces.BridgeTraderTimeInForce
            Dim contingentlimitreqprice As Double
            Dim groupNumber As Integer
            Dim optionType As BridgeTraderInterfaces.BridgeTraderOptionType
            Dim expirationDate As Date
            Dim cp As ICompanyPrices
            Dim tenor As String
            Dim reqPrice As Double
            Dim strike As Double
            Dim personNumber As Long
            Dim order_positionproduct As String

            ' Contingent legs that are not used keep the values until_cancelled and a price of 0.
            contingentstoptif = BridgeTraderInterfaces.BridgeTraderTimeInForce.until_cancelled
            contingentstopreqprice = 0
            contingentlimittif = BridgeTraderInterfaces.BridgeTraderTimeInForce.until_cancelled
            contingentlimitreqprice = 0

            If CheckBoxContingent.Checked Then
                If CheckBoxContingentStop.Checked Then
                    contingentstoptif = CType(cboOrderTypeContStopExt.SelectedItem, PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce)).valueObject
                    contingentstopreqprice = CDbl(NumericUpDownContStop.Value)
                End If
                If CheckBoxContingentLimit.Checked Then
                    contingentlimittif = CType(cboOrderTypeContLimitExt.SelectedItem, PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce)).valueObject
                    contingentlimitreqprice = CDbl(NumericUpDownContLimit.Value)
                End If
            End If

            ' The application's group number is used only on a group ticket. Single-account
            ' tickets replace it with -1 further down.
            groupNumber = mApplication.GroupNumber()

            ' The wait cursor, status text and Refresh make the busy state visible before the
            ' order calls run.
            Cursor = Cursors.WaitCursor

            SetStatus(mStrings.GetValue("status.processing.request"))

            Me.Refresh()

            If RadioButtonPut.Checked = True Then
                optionType = BridgeTraderInterfaces.BridgeTraderOptionType.put
            Else
                optionType = BridgeTraderInterfaces.BridgeTraderOptionType.call_option
            End If

            ' An option's expiration comes from the tenor's price settings. If no current price
            ' exists, expirationDate keeps the default Date value.
            If IsOption Then
                cp = mApplication.GetCurrentPrice(product)

                If cp IsNot Nothing Then
                    tenor = CType(cboTenor.SelectedItem, PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
                    ' A tenor that parses as a date is looked up directly. Any other tenor is
                    ' resolved against the server's current date and time.
                    If IsDate(tenor) Then
                        expirationDate = cp.Settings.PricesSettings(CDate(tenor)).ExpirationDate
                    Else
                        expirationDate = cp.Settings.PricesSettings(tenor, Main.ptApplication.bridgeTrader.ServerDateTime).ExpirationDate
                    End If
                End If
            Else
                ' Non-option orders carry the fixed date 1990-01-01 instead of an expiration.
                expirationDate = DateSerial(1990, 1, 1)
            End If

            ' A market open uses the fill that ValidOrder stored. A market close of a buy uses the
            ' last bid and a market close of a sell uses the last ask. Every other order type,
            ' stop-limit included, sends the limit control's value.
            If mOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.market And mOperation <> PTOrderOperationType.close Then
                reqPrice = mFill
            ElseIf mOperation = PTOrderOperationType.close And mOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.market Then
                If buyOrSell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.buy Then
                    reqPrice = mLastBid
                Else
                    reqPrice = mLastAsk
                End If
            Else
                reqPrice = NumericUpDownLimit.Value
            End If

            If IsOption Then
                strike = NumericUpDownStrike.Value
            Else
                strike = 0
            End If

            ' On a single-account ticket, the selected person text is converted implicitly to
            ' Long. On a group ticket the person number stays 0 and SaveSizeValues is called
            ' instead.
            personNumber = 0
            If Not mIsGroupOrderForm Then
                personNumber = mAccountManager.SelectedPerson
                groupNumber = -1
            Else
                SaveSizeValues()
            End If

            ' Closes and changes build their inputs for the position's product. New orders use the
            ' form's product.
            If mOperation = PTOrderOperationType.close Or mOperation = PTOrderOperationType.change Then
                order_positionproduct = mOpenPosition.Product
            Else
                order_positionproduct = product
            End If

            Dim isOptionByPositionProduct As Boolean = IsOption

            ' OrderInputs are always built. The second set, built with True, exists only for a
            ' change and is later sent as the replacement order.
            Dim orderInputs As List(Of PTOrder.orderInputs) = GetOrderInputs(False, reqPrice, order_positionproduct)
            Dim buyDiffProd As List(Of PTOrder.orderInputs) = Nothing
            If mOperation = PTOrderOperationType.change Then
                buyDiffProd = GetOrderInputs(True, reqPrice, order_positionproduct)
            End If

            Dim data As New PTOrder.OrderInputData With {
                .BuyOrSell = buyOrSell,
                .PersonNumber = personNumber,
                .Quantity = quantity,
                .GroupNumber = groupNumber,
                .RequestedPrice = reqPrice,
                .OptionType = optionType,
                .Strike = strike,
                .ExpirationDate = expirationDate,
                .ContingentStopTimeInForce = contingentstoptif,
                .ContingentStopRequestedPrice = contingentstopreqprice,
                .ContingentLimitTimeInForce = contingentlimittif,
                .ContingentLimitRequestedPrice = contingentlimitreqprice,
                .OrderInputs = orderInputs,
                .ChangePendingOrderInputs = buyDiffProd}
            Return data
        End Function

        '----------------------------------------------------------------------------------------
        Private Sub ProcessOrderForm(ByVal orderData As PTOrder.OrderInputData, ByVal orderMethod As PTOrder.orderMethods)
            ' Close sends a close for the ticket's position. Change cancels first and then places
            ' the replacement. Any other operation opens a new order.
            Select Case mOperation
                Case PTOrderOperationType.close
                    ' A close goes against the position's own order number and product, with the
                    ' directed commission set in ValidOrder.
                    mOrder.CloseOrder(
                        mOpenPosition.OrderNumber, 'closeOrderNumber
                        mOpenPosition.Product,
                        mOrderType, 'orderType,
                        mTimeInForce, 'timeInForce,
                        orderData.RequestedPrice, 'requestPrice,
                        orderData.Quantity, 'quantity,
                        mCommission, 'DirectedCommission
                        orderData.GroupNumber, 'groupNumber,
                        orderData.OrderInputs, 'orderInputs,
                        New PTOrder.extraDataParams(orderMethod), ' extraDataParams
                        True)

                Case PTOrderOperationType.change
                    'Change
                    If mAccount Is Nothing And Not mIsGroupOrderForm Then
                        LoadAccount(mOpenPosition.AccountNumber.ToString.Trim) 'open position -> account
                    End If

                    Dim closingPos As IBTOpenPosition = Nothing

                    ' If the position is a close, its open position is looked up now, so the
                    ' replacement can be sent as a close after the cancel.
                    If mOpenPosition.isClose Then
                        closingPos = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)

                        ' cancel close order, do after open
                    End If

                    ' Every input line is marked for cancellation, so CancelOrder removes the
                    ' existing order for each person before any replacement is sent.
                    If orderData.OrderInputs IsNot Nothing Then
                        For Each op As PTOrder.orderInputs In orderData.OrderInputs
                            ' change should just send cancellation request for all orders
                            ' (opencancellation hits when has close order, gets skipped when price server processes - change order is for one position/one side)
                            op.cancel_order = 1
                        Next
                    End If

                    'put all cascade changes in change order because we need to worry about sending the old change and new open orders to the BTL before we update positons or we get orphan qty
                    'so CancelOrder can have the cascade orders to change as well. 
                    'hedgeChanges DoesNOT provide what we need to undo the old changes.
                    'BTL will NOT pass along new open order if old change was not successful. 
                    mOrder.CancelOrder(
                        mOpenPosition,
                        orderData.GroupNumber,
                        orderData.OrderInputs,
                        New PTOrder.extraDataParams(orderMethod))

                    ' The loop works on a shallow copy of the results, so it is not tied to any
                    ' later change of mOrder.mOrderResults.
                    Dim oResults As ArrayList = mOrder.mOrderResults.Clone()

                    ' One result with SuccessCode 1 is enough to send a replacement. Each failed
                    ' result removes the first pending input with the same person number, so a
                    ' person whose cancel failed gets no new order.
                    Dim changeok As Boolean = False
                    For Each o As IOrderResult In oResults
                        If o IsNot Nothing Then
                            If o.SuccessCode = 1 Then
                                changeok = True
                            Else 'remove all corresponding 
                                If orderData.ChangePendingOrderInputs IsNot Nothing Then
                                    Dim k As Integer
                                    Dim itemToDeleteIndex As Integer = -1

                                    ' Only the first match is removed. If a person appears twice,
                                    ' a second failed result is needed to remove the second entry.
                                    For k = 0 To orderData.ChangePendingOrderInputs.Count - 1
                                        If orderData.ChangePendingOrderInputs(k).person_number = CLng(o.PersonNumber) Then
                                            itemToDeleteIndex = k
                                            Exit For
                                        End If
                                    Next
                                    If itemToDeleteIndex >= 0 Then
                                        orderData.ChangePendingOrderInputs.RemoveAt(itemToDeleteIndex)
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' If no cancel succeeds, nothing else is sent.
                    If changeok Then
                        ' A changed close order is resent as a close against the position's order
                        ' number. Otherwise the replacement is sent as a new open order built from
                        ' the form.
                        If closingPos IsNot Nothing AndAlso closingPos.OrderNumber <> 0 Then
                            mOrder.CloseOrder(closingPos.OrderNumber,
                                closingPos.Product,
                                mOrderType,
                                mTimeInForce,
                                orderData.RequestedPrice,
                                orderData.Quantity,
                                mCommission,
                                orderData.GroupNumber,
                                orderData.ChangePendingOrderInputs,
                                New PTOrder.extraDataParams(orderMethod),
                                True)

                        Else
                            mOrder.OpenOrder(
                                orderData.BuyOrSell,
                                mOrderType,
                                mTimeInForce,
                                product, orderData.RequestedPrice,
                                orderData.Quantity,
                                orderData.PersonNumber,
                                orderData.Strike,
                                orderData.OptionType,
                                orderData.ExpirationDate,
                                mCommission,
                                orderData.GroupNumber,
                                orderData.ChangePendingOrderInputs,
                                orderData.ContingentStopTimeInForce,
                                orderData.ContingentStopRequestedPrice,
                                orderData.ContingentLimitTimeInForce,
                                orderData.ContingentLimitRequestedPrice,
                                New PTOrder.extraDataParams(orderMethod),
                                FxBPricesInterfaces.HedgeType.none,
                                True)
                        End If
                    End If

                Case Else
                    ' A new order uses the first set of inputs together with both contingent legs.
                    ' HedgeType is always none from this form.
                    mOrder.OpenOrder(
                        orderData.BuyOrSell,
                        mOrderType,
                        mTimeInForce,
                        product, orderData.RequestedPrice,
                        orderData.Quantity,
                        orderData.PersonNumber,
                        orderData.Strike,
                        orderData.OptionType,
                        orderData.ExpirationDate,
                        mCommission,
                        orderData.GroupNumber,
                        orderData.OrderInputs,
                        orderData.ContingentStopTimeInForce,
                        orderData.ContingentStopRequestedPrice,
                        orderData.ContingentLimitTimeInForce,
                        orderData.ContingentLimitRequestedPrice,
                        New PTOrder.extraDataParams(orderMethod),
                        FxBPricesInterfaces.HedgeType.none,
                        True)
            End Select
        End Sub


        '----------------------------------------------------------------------------------------
        Private Sub CheckForPriceAlerts(ByVal orders As IOrders, ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderQty As Long, ByVal reqPrice As Double)
            ' Only the first result is read. With no results nothing happens here, and
            ' UpdateWithProcessOrderFormResults is not called.
            If mOrder.mOrderResults.Count > 0 Then
                Dim orderResult As IOrderResult = mOrder.mOrderResults.Item(0)

                ' SuccessCode 2 is a price-change alert. When TREAT_PRICE_ALERT_AS_ERROR is
                ' non-zero for that person and product, the alert is handled as an ordinary
                ' result. Otherwise the user is asked whether to resubmit.
                If orderResult IsNot Nothing AndAlso orderResult.SuccessCode = 2 Then
                    ' it is just a price change alert
                    If GetIntConfigurationValue(CInt(orderResult.PersonNumber), "PRODUCT_SETTINGS", "TREAT_PRICE_ALERT_AS_ERROR", 0) <> 0 Then
                        UpdateWithProcessOrderFormResults(buyOrSell, orderQty, reqPrice)
                    Else
                        UpdateCursor(Cursors.Default)

                        ' The question shows the settled price from the result, formatted for the
                        ' product.
                        Dim questionText As String = mStrings.GetValue("do.you.want.to.resubmit.cause.price.changed") & vbCrLf & vbCrLf & mStrings.GetValue("lbl.current.value") & " " & FormatPrice(orderResult.SettledPrice, product, False)

                        ' The question is non-modal, so the answer arrives later in
                        ' OnPriceChangeAlertConfirmResult. The array's positions 0 to 4 are
                        ' orders, side, quantity, requested price and result, and that callback
                        ' reads them by those same indices.
                        mMsgBox.QuestionStrNonModal("title.price.change.alert", questionText, AddressOf OnPriceChangeAlertConfirmResult, New Object() {orders, buyOrSell, orderQty, reqPrice, orderResult})
                    End If
                Else
                    UpdateWithProcessOrderFormResults(buyOrSell, orderQty, reqPrice)
                End If
            End If
        End Sub

        Private Sub OnPriceChangeAlertConfirmResult(state As Object)
            ' If the state is not a MessageBoxResults, results stays Nothing and the Finally block
            ' only resets the form.
            Dim results As Models.Logger.MessageBoxResults = Nothing
            Dim price As Double

            Try
                results = TryCast(state, Models.Logger.MessageBoxResults)

                If results IsNot Nothing Then
                    Try
                        ' The original requested price is read first, so a No answer reports
                        ' results with the price that was sent.
                        price = CDbl(results.ExtraData(3))

                        ' On Yes, the settled price from the alert replaces the requested price
                        ' before the orders are resubmitted.
                        If results.Result = vbYes Then
                            Dim orders As IOrders = CType(results.ExtraData(0), IOrders)
                            price = CType(results.ExtraData(4), IOrderResult).SettledPrice

                            UpdateCursor(Cursors.WaitCursor)

                            ' The price is rewritten on a group ticket or when there is exactly
                            ' one order. The type of the first order decides whether the list is
                            ' treated as opens or as closes.
                            If mIsGroupOrderForm OrElse orders.Count = 1 Then
                                If TypeOf orders(0) Is IOrderOpen Then
                                    For Each orderOpen As IOrderOpen In orders
                                        orderOpen.RequestedPrice = price
                                    Next
                                ElseIf TypeOf orders(0) Is IOrderClose Then
                                    For Each orderClose As IOrderClose In orders
                                        orderClose.RequestedPrice = price
                                    Next
                                End If
                            End If

                            ' Resubmits the same orders object. Other arguments are as shown.
                            mOrder.BTLPlaceOrder(orders, Nothing, True)
                        Else
                            ' The side comes back from the stored Object as an Integer and is
                            ' converted implicitly to the enum.
                            Dim buyOrSell As BridgeTraderInterfaces.BridgeTraderBuyIndicator = CInt(results.ExtraData(1))
                            Dim orderQty As Long = CLng(results.ExtraData(2))


                            UpdateWithProcessOrderFormResults(buyOrSell, orderQty, price)
                        End If
                    Catch ex As Exception
                        AlertException(ex)
                    End Try
                End If
            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            Finally
                ' After Yes the form is kept for the resubmitted order. Any other answer, or a
                ' missing result, resets it.
                If results Is Nothing OrElse Not results.Result = vbYes Then
                    ResetForm()
                End If
            End Try
        End Sub

    End Class
End Namespace
