' Keeps the order form's buy and sell buttons, commission labels and default stop or limit levels
' in step with incoming prices. UpdatePrice is the entry point for a price update. It guards
' against re-entry and against a closing or hidden form, and loads expiries and the strike the
' first time. It then takes bid and ask from the cash price, or from an option quote through
' GetBidAndAskFromStrike, and writes them into the button captions. Because updates may arrive off
' the UI thread, most control access is marshalled with Invoke on the top-level control, or on the
' control itself when there is none. BuySellButtonEnabled combines operation type, open position
' and option-quote state under a non-blocking lock to decide which buttons are enabled.
Imports PTModels.Models
Imports PTModels.Models.Application
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.config.PTConfiguration
Imports PTStrings
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports System.Threading
Imports ProTrader.Utilities

Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements IOrderForm


#Region "Variables"

#End Region

#Region "Controls"

#End Region

#Region "Form Updates"


    ''' <summary>
    ''' companyPrice is ByRef, so when the caller passes Nothing, the price fetched here is also
    ''' handed back to the caller. ignoreVisibility lets a hidden form refresh, and productChanged
    ''' is passed on to UpdateStrike.
    ''' </summary>
    Private Sub UpdatePrice(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices, Optional ByVal ignoreVisibility As Boolean = False, Optional productChanged As Boolean = False)

        If mClosing Then Exit Sub
        ' mUpdating blocks re-entry, so an update that arrives while another is running is dropped
        ' rather than queued.
        If mUpdating Then
            Exit Sub
        End If

        ' A disposing form or parent is skipped because the Invoke calls below would target
        ' controls that are being torn down.
        If Me.Disposing Then Exit Sub
        If TopLevelControl IsNot Nothing AndAlso TopLevelControl.Disposing Then Exit Sub

        ' Nothing is done without a product, or while the form is hidden unless ignoreVisibility
        ' is set.
        If String.IsNullOrEmpty(product) Or (Me.Visible = False And Not ignoreVisibility) Then Exit Sub

        ' The flag is set before the Try so that the Finally block always clears it, including on
        ' an exception or an early Exit Sub.
        mUpdating = True

        Try
            If companyPrice Is Nothing Then
                ' With no price supplied, the latest stored price for the form's product is used.
                companyPrice = mApplication.GetCurrentPrice(product)

            End If

            If companyPrice IsNot Nothing Then

                Dim lPrices As FxBPricesInterfaces.IPrices = companyPrice.Prices

                ' An update for a different symbol than the form's product is ignored.
                If lPrices.Symbol <> product Then
                    'Pair does not match so cannot continue
                    mUpdating = False
                    Exit Sub
                End If

                ' Expiries are loaded on first use, when the combo is still empty, except when
                ' amending a limit order. Setting mUpdateStrikeParam makes the strike refresh in
                ' the same pass.
                If cboTenor.Items.Count = 0 And Not mOperation = PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER Then
                    mUpdateStrikeParam = True

                    If cboTenor.InvokeRequired Then
                        If TopLevelControl IsNot Nothing Then
                            TopLevelControl.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                        Else
                            cboTenor.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                        End If
                    Else
                        UpdateExpiry()
                    End If

                End If

                ' The flag is consumed once, so the strike is rebuilt only after an expiry load or
                ' an external request.
                If mUpdateStrikeParam Then
                    mUpdateStrikeParam = False
                    UpdateStrike(lPrices, productChanged)
                End If

                ' For options, bid and ask come from the quote at the selected expiry and strike.
                ' noOptionData records whether either side fails BaseQuote.IsBidAskValid.
                If IsOption Then
                    GetBidAndAskFromStrike(companyPrice, mLastBid, mLastAsk)
                    noOptionData = Not BaseQuote.IsBidAskValid(mLastBid) OrElse Not BaseQuote.IsBidAskValid(mLastAsk)

                Else
                    mLastBid = lPrices.PriceData(PriceValueTypes.BID)
                    mLastAsk = lPrices.PriceData(PriceValueTypes.Offer)

                End If
                ' With no offer or no usable option data, each button shows only its Tag caption
                ' with no price, and the no-offer status is shown. Both buttons are disabled, and
                ' the GoTo skips the status-clearing step so the message stays visible.
                If (IsOption) Then
                    Dim noOfferThisExpiry = thereIsNoOfferThisExpiry
                    If noOfferThisExpiry OrElse noOptionData Then
                        If ButtonBuy.InvokeRequired Then
                            If TopLevelControl IsNot Nothing Then
                                TopLevelControl.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), CStr(ButtonBuy.Tag))
                            Else
                                ButtonBuy.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), CStr(ButtonBuy.Tag))
                            End If
                        Else
                            UpdateBuyText(CStr(ButtonBuy.Tag))
                        End If
                        If ButtonSell.InvokeRequired Then
                            If TopLevelControl IsNot Nothing Then
                                TopLevelControl.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), CStr(ButtonSell.Tag))
                            Else
                                ButtonSell.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), CStr(ButtonSell.Tag))
                            End If
                        Else
                            UpdateSellText(CStr(ButtonSell.Tag))
                        End If

                        SetStatus(mNoOfferThisExpiry)

                        ButtonEnabled(False, ButtonBuy)
                        ButtonEnabled(False, ButtonSell)
                        GoTo SuppressLabelStatusEmpty
                    End If
                End If

                Dim tenor As Object
                If cboTenor.InvokeRequired Then
                    If (TopLevelControl IsNot Nothing) Then
                        tenor = TopLevelControl.Invoke(New GetSelectedLookUpItemDelegate(AddressOf GetSelectedLookUpItem), cboTenor)
                    Else
                        tenor = cboTenor.Invoke(New GetSelectedLookUpItemDelegate(AddressOf GetSelectedLookUpItem), cboTenor)
                    End If
                Else
                    tenor = GetSelectedLookUpItem(cboTenor)
                End If

                ' If no order type is selected, orderType keeps the enum's default value. Only
                ' MARKET gets price captions below.
                Dim orderType As BridgeTraderInterfaces.BridgeTraderOrderType
                Dim orderTypeObj As Object

                If cboOrderType.InvokeRequired Then
                    If (TopLevelControl IsNot Nothing) Then
                        orderTypeObj = TopLevelControl.Invoke(New GetSelectedLookUpItemDelegate(AddressOf GetSelectedLookUpItem), cboOrderType)
                        If orderTypeObj IsNot Nothing Then
                            ' Each combo item is a PTListItem wrapping the order type, so the enum
                            ' is read from valueObject.
                            orderType = CType(orderTypeObj, PTListItem(Of BridgeTraderOrderType)).valueObject
                        End If
                    Else
                        orderTypeObj = cboOrderType.Invoke(New GetSelectedLookUpItemDelegate(AddressOf GetSelectedLookUpItem), cboOrderType)
                        If orderTypeObj IsNot Nothing Then
                            orderType = CType(orderTypeObj, PTListItem(Of BridgeTraderOrderType)).valueObject
                        End If
                    End If
                Else
                    If cboOrderType.SelectedItem IsNot Nothing Then
                        orderType = CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject
                    End If
                End If


                Dim orderTypeExtItems = cboOrderTypeExt.Items

                ' For market orders the Buy caption shows the ask and the Sell caption shows the
                ' bid. Each caption is built as the Tag, the at-symbol text and the formatted
                ' price, separated by two spaces.
                If orderType = BridgeTraderInterfaces.BridgeTraderOrderType.MARKET Then

                    If ButtonBuy.InvokeRequired Then
                        If TopLevelControl IsNot Nothing Then
                            TopLevelControl.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), CStr(ButtonBuy.Tag) + "  " + mAtSymbol + "  " + Format.FormatPrice(mLastAsk, product, False))
                        Else
                            ButtonBuy.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), CStr(ButtonBuy.Tag) + "  " + mAtSymbol + "  " + Format.FormatPrice(mLastAsk, product, False))
                        End If
                    Else
                        UpdateBuyText(CStr(ButtonBuy.Tag) + "  " + mAtSymbol + "  " + Format.FormatPrice(mLastAsk, product, False))
                    End If

                    If ButtonSell.InvokeRequired Then
                        If TopLevelControl IsNot Nothing Then
                            TopLevelControl.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), CStr(ButtonSell.Tag) + "  " + mAtSymbol + "  " + Format.FormatPrice(mLastBid, product, False))
                        Else
                            ButtonSell.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), CStr(ButtonSell.Tag) + "  " + mAtSymbol + "  " + Format.FormatPrice(mLastBid, product, False))
                        End If
                    Else
                        UpdateSellText(CStr(ButtonSell.Tag) + "  " + mAtSymbol + "  " + Format.FormatPrice(mLastBid, product, False))
                    End If
                End If

                ' The status is cleared only when it still holds the no-offer message, so other
                ' status messages survive a normal update.
                If LabelStatus.Text = mNoOfferThisExpiry Then
                    SetStatus("")
                End If
SuppressLabelStatusEmpty:

            End If
            ' This is a one-shot step. When the buttons were held off until the first price
            ' arrived, they are switched on here. Focus then goes to whichever button is the only
            ' enabled one.
            If Not mEnableBuySellButtons And mEnableButtonsOnPriceUpdate Then
                mEnableButtonsOnPriceUpdate = False
                mEnableBuySellButtons = True
                BuySellButtonEnabled()
                If ButtonBuy.Enabled And Not ButtonSell.Enabled Then
                    ButtonBuy.Focus()
                ElseIf Not ButtonBuy.Enabled And ButtonSell.Enabled Then
                    ButtonSell.Focus()
                End If
            End If

        Catch ex As Exception
            ' Errors are logged as debug messages and not rethrown, so later price updates keep
            ' being processed.
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        Finally
            mUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' Picks a buy and sell commission pair by three choices: account defaults or user defaults,
    ''' cash or option, and amending (close rates) or opening. It shows them in the commission
    ''' labels.
    ''' </summary>
    Private Sub SetCommission()
        Dim lComBuy, lComSell As Double
        Dim lDefault As New PTUser.PTDefaultCommissions
        ' Without an account the user's defaults are used; otherwise a fresh defaults object is
        ' filled from mAccount through SetFrom.
        If mAccount Is Nothing Then
            lDefault = PTUser.currentUser.defaultCommission

        Else
            lDefault.SetFrom(mAccount)

        End If

        If RadioButtonCash.Checked Then
            If mOperation = PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER Then
                lComBuy = lDefault.cashCloseBuy
                lComSell = lDefault.cashCloseSell

            Else
                lComBuy = lDefault.cashOpenBuy
                lComSell = lDefault.cashOpenSell

            End If

        Else
            If mOperation = PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER Then
                ' A knockout position being amended uses the single knockout rate for both sides.
                If mOpenPosition IsNot Nothing AndAlso CType(mOpenPosition, CBTPosition).Strategy = BridgeTraderInterfaces.OptionStrategies.KNOCKOUT Then
                    lComBuy = lDefault.optionKnockout
                    lComSell = lComBuy
                Else
                    lComBuy = lDefault.optionCloseBuy
                    lComSell = lDefault.optionCloseSell
                End If

            Else
                lComBuy = lDefault.optionOpenBuy
                lComSell = lDefault.optionOpenSell

            End If

        End If


        ' The labels are written directly, so this must run on the UI thread.
        LabelCommissionBuy.Text = mCommissionLbl + " " + Format.FormatNonPriceValue(lComBuy)
        LabelCommissionSell.Text = mCommissionLbl + " " + Format.FormatNonPriceValue(lComSell)

    End Sub


    ''' <summary>
    ''' The account is reloaded only when the selector is usable. Commission is always recomputed
    ''' because it depends on mAccount.
    ''' </summary>
    Private Sub UpdateAccount()
        If AccountSelector.Visible And AccountSelector.Enabled Then
            LoadAccount(mAccountManager.SelectedPerson)
        End If
        SetCommission()
    End Sub

    ''' <summary>
    ''' Its signature matches ButtonEnabled so the method can marshal itself with Invoke.
    ''' </summary>
    Private Delegate Sub dlgButtonEnabled(ByVal IsEnabled As Boolean, ByRef btn As DevExpress.XtraEditors.SimpleButton)

    ''' <summary>
    ''' Off the UI thread the call is re-invoked through the top-level control, or through the
    ''' button itself if there is none. On that second pass InvokeRequired is false and Enabled is
    ''' set.
    ''' </summary>
    Private Sub ButtonEnabled(ByVal IsEnabled As Boolean, ByRef btn As DevExpress.XtraEditors.SimpleButton)

        If btn.InvokeRequired Then
            If TopLevelControl IsNot Nothing Then
                TopLevelControl.Invoke(New dlgButtonEnabled(AddressOf ButtonEnabled), IsEnabled, btn)
                Exit Sub
            End If
            btn.Invoke(New dlgButtonEnabled(AddressOf ButtonEnabled), IsEnabled, btn)

        Else
            btn.Enabled = IsEnabled

        End If

    End Sub

    Protected Sub BuySellButtonEnabled()

        'May experience a deadlock as we try to lock applicationModel.pricingDataAccessForm.TradeUpdatesSyncObject
        'so just try and lock for this thread if not then return so that we dont prevent this object from processing
        'page request thread if we are accesing both
        'updates processing thread will be accessing this object and page request thread requires access to both this object and
        '        ApplicationModel.pricingDataAccessForm.TradeUpdatesSyncObject


        If Monitor.TryEnter(orderInProgressSyncObject) Then
            ' This is reached only when the lock was obtained. If another thread holds
            ' orderInProgressSyncObject, the whole update is skipped and the buttons keep their
            ' current state. The rules below run in order, and the first one that exits decides
            ' the outcome.
            Try
                ' The master switch keeps both buttons off, for example until UpdatePrice enables
                ' them on the first price.
                If Not mEnableBuySellButtons Then
                    ButtonEnabled(False, ButtonBuy)
                    ButtonEnabled(False, ButtonSell)
                    Exit Sub
                End If

                ' An option with no offer at this expiry, or no valid bid or ask, cannot be traded
                ' on either side.
                If IsOption Then
                    Dim noOfferThisExpiry = thereIsNoOfferThisExpiry
                    If noOfferThisExpiry OrElse noOptionData Then
                        ButtonEnabled(False, ButtonBuy)
                        ButtonEnabled(False, ButtonSell)
                        Exit Sub
                    End If
                End If
                ' When amending, a button is enabled only for a position with quantity above zero
                ' that is not already on that side. For example, isBuy False with Quantity 10
                ' enables Buy and leaves Sell as isSell dictates.
                If OperationType = PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER Then
                    ButtonEnabled(mOpenPosition IsNot Nothing AndAlso (Not mOpenPosition.isBuy And mOpenPosition.Quantity > 0), ButtonBuy)
                    ButtonEnabled(mOpenPosition IsNot Nothing AndAlso (Not mOpenPosition.isSell And mOpenPosition.Quantity > 0), ButtonSell)
                    Exit Sub
                End If

                ' When closing a single position, the enabled button matches the position's own
                ' side flag, unlike the amend rule above.
                If OperationType = PTOrderOperationType.CLOSE_SINGLE_POSITION Then
                    ButtonEnabled(mOpenPosition IsNot Nothing AndAlso mOpenPosition.isBuy, ButtonBuy)
                    ButtonEnabled(mOpenPosition IsNot Nothing AndAlso mOpenPosition.isSell, ButtonSell)
                    Exit Sub
                End If

                ' Default case: IsBuy alone enables only Buy, not IsBuy enables only Sell, and
                ' IsBuyOrSell enables both.
                ButtonEnabled(IsBuy Or IsBuyOrSell, ButtonBuy)
                ButtonEnabled(Not IsBuy Or IsBuyOrSell, ButtonSell)

                ' These option checks can only disable buttons that were enabled above, never
                ' enable them.
                If IsOption Then
                    If mApplication.DisableOpenSellOptions Then
                        ButtonEnabled(False, ButtonSell)
                    End If
                    If mOptionQuoteRow.noOfferThisExpiry Then
                        ButtonEnabled(False, ButtonSell)
                        ButtonEnabled(False, ButtonBuy)
                    End If
                End If

                If String.IsNullOrEmpty(product) Then
                    ButtonEnabled(False, ButtonBuy)
                    ButtonEnabled(False, ButtonSell)
                End If
            Finally
                ' Released in Finally, so each early Exit Sub above still frees the lock.
                Monitor.Exit(orderInProgressSyncObject)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Off the UI thread this re-invokes itself and returns, so ButtonBuy.Text is only ever set on
    ''' the UI thread.
    ''' </summary>
    Private Sub UpdateBuyText(ByVal buyText As String)
        If Me.InvokeRequired Then
            If TopLevelControl IsNot Nothing Then
                TopLevelControl.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), buyText)
                Exit Sub
            End If

            Me.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), buyText)

            Exit Sub
        End If

        ButtonBuy.Text = buyText

    End Sub
    ''' <summary>
    ''' Uses the same marshalling pattern as UpdateBuyText, applied to the Sell button.
    ''' </summary>
    Private Sub UpdateSellText(ByVal sellText As String)

        If Me.InvokeRequired Then
            If TopLevelControl IsNot Nothing Then
                TopLevelControl.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), sellText)
                Exit Sub
            End If
            Me.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), sellText)
            Exit Sub
        End If

        ButtonSell.Text = sellText
    End Sub

#End Region


#Region "Functions"

    ''' <summary>
    ''' Clears both the typed text and the loaded items of the expiry combo.
    ''' </summary>
    Private Sub clearComboExpiry()
        cboTenor.Text = ""
        cboTenor.ClearControl()
    End Sub


    ''' <summary>
    ''' Returns dblFill shifted by the user's stop/limit gap, with the direction set by side and
    ''' order type, and never below one smallest unit. Any exception is logged and the value reached
    ''' so far is returned, which is at least dblFill.
    ''' </summary>
    Private Function GetStopLimitValue(ByVal dblFill As Double, ByVal symbol As String, ByVal orderType As BridgeTraderOrderType, ByVal operationType As PTOrderOperationType) As Double
        Dim val As Double
        Try

            val = dblFill

            Dim lStopLimitGap As Double
            Dim minPips As Double
            Dim gap As Double

            ' This price is only used to read the minimum trading increment when amending.
            Dim price = mApplication.GetCurrentPrice(product)
            Dim lDecimals As Integer
            lDecimals = ApplicationModel.GetSymbolDecimalPlaces(symbol)
            ' The decimal count is rounded down to an even number before scaling. With 5 decimals,
            ' 10^(5-1) = 10000, so a stopLimitGap setting of 20 becomes 0.002 and gap becomes
            ' 0.0001. With 2 decimals the divisor is 100.
            Dim lPowValue As Double = 10 ^ (lDecimals - (lDecimals Mod 2))
            lStopLimitGap = mUserAcc.tradingDefaults.stopLimitGap / lPowValue
            gap = 1 / lPowValue

            ' The form's own mOperation governs this minimum-increment check. The operationType
            ' argument governs the direction below.
            If mOperation = PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER Then
                minPips = price.SettingsModels(0).GetSAMData(SAMDataValues.MinTradingIncrement)

                If lStopLimitGap <= minPips Then
                    lStopLimitGap = price.SettingsModels(0).GetSAMData(SAMDataValues.MinTradingIncrement)
                End If

            End If


            Dim valPlus As Double = dblFill + lStopLimitGap
            Dim valMinus As Double = dblFill - lStopLimitGap

            ' When closing: a sell position's stop and a buy position's limit go above the fill,
            ' and a buy position's stop and a sell position's limit go below it.
            If operationType = PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER Then
                ' Closing positions
                Dim lIsSell, lIsBuy As Boolean

                ' With no open position, the form's own side flags stand in for the position's
                ' side.
                If mOpenPosition Is Nothing Then
                    lIsSell = IsSell
                    lIsBuy = IsBuy
                Else
                    lIsSell = mOpenPosition.isSell
                    lIsBuy = mOpenPosition.isBuy
                End If


                If (lIsSell And orderType = BridgeTraderOrderType.StopOrder) Or (lIsBuy And orderType = BridgeTraderOrderType.LimitOrder) Then
                    val = valPlus
                End If
                If (lIsBuy And orderType = BridgeTraderOrderType.StopOrder) Or (lIsSell And orderType = BridgeTraderOrderType.LimitOrder) Then
                    val = valMinus
                End If
            Else
                ' When opening: a sell stop or buy limit goes below the fill, and a sell limit or
                ' buy stop goes above it. For example, fill 1.1000 with gap 0.0020 gives a buy
                ' limit of 1.0980.
                If (IsSell And orderType = BridgeTraderOrderType.StopOrder) Or (IsBuy And orderType = BridgeTraderOrderType.LimitOrder) Then
                    val = valMinus
                End If
                If (IsSell And orderType = BridgeTraderOrderType.LimitOrder) Or (IsBuy And orderType = BridgeTraderOrderType.StopOrder) Then
                    val = valPlus
                End If
            End If

            ' This floor stops the result reaching zero or below. For example, fill 0.0010 minus
            ' gap 0.0020 gives -0.0010, which is raised to 0.0001.
            If val < gap Then
                val = gap
            End If
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "GetStopLimitValue")
        End Try
        Return val
    End Function

    ''' <summary>
    ''' Builds the option quote for the selected expiry, call or put, strike, and the open
    ''' position's strategy and barrier. It stores the quote in mOptionQuote and returns its offer
    ''' and bid through ask and bid.
    ''' </summary>
    Private Sub GetBidAndAskFromStrike(ByRef compPrices As ICompanyPrices, ByRef bid As Double, ByRef ask As Double)

        Dim tenor As String = ""

        ' On a disposing form, bid and ask are left untouched, so the caller keeps its previous
        ' values.
        If Me.Disposing OrElse Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.Disposing Then
            Exit Sub
        End If
        Dim tenVal As Object
        If cboTenor.InvokeRequired Then
            If TopLevelControl IsNot Nothing Then
                tenVal = TopLevelControl.Invoke(New GetSelectedLookUpItemDelegate(AddressOf GetSelectedLookUpItem), cboTenor)
            Else
                tenVal = cboTenor.Invoke(New GetSelectedLookUpItemDelegate(AddressOf GetSelectedLookUpItem), cboTenor)
            End If
            ' An expiry item may be a plain date, used as text, or an ExpiryDisplay list item
            ' whose tenor string is used.
            If IsDate(tenVal) Then
                tenor = tenVal.ToString
            Else
                tenor = CType(tenVal, PTListItem(Of ExpiryDisplay)).valueObject.tenor
            End If
        Else
            If IsDate(GetSelectedLookUpItem(cboTenor)) Then
                tenor = GetSelectedLookUpItem(cboTenor).ToString
            Else
                tenor = CType(GetSelectedLookUpItem(cboTenor), PTListItem(Of ExpiryDisplay)).valueObject.tenor
            End If
        End If
        Dim type As fxbOptionType = If(RadioButtonCall.Checked, fxbOptionType.CALL, fxbOptionType.PUT)


        ' The quote row is re-initialised on every call with the current server time, so the quote
        ' reflects the selected expiry at this moment.
        mOptionQuoteRow.Initialize(tenor, compPrices, mApplication.GetServerTime)
        Dim oq As IOptionQuote
        Dim pos = TryCast(mOpenPosition, CBTPosition)
        Dim lStrategy As OptionStrategies = Nothing
        Dim lBarrier As Double?
        If pos IsNot Nothing Then
            lStrategy = pos.Strategy
            lBarrier = pos.Barrier
        End If

        oq = mOptionQuoteRow.GetOptionQuote(type, NumericUpDownStrike.Value, False, Nothing, lStrategy, lBarrier)

        mOptionQuote = oq

        Dim priceStatus = oq.Status
        ' Outside amend mode, a NoOffer or NoRate quote yields -1 for both sides. An amend still
        ' reads whatever prices the quote holds.
        If (mOperation <> PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER) And (priceStatus = PriceDataStatus.NoOffer Or priceStatus = PriceDataStatus.NoRate) Then
            ask = -1
            bid = -1
        Else
            Try
                ask = oq.PriceData(PriceValueTypes.Offer)
                bid = oq.PriceData(PriceValueTypes.BID)
                ' In volatility display mode, the prices are replaced by the trader volatility of
                ' the first depth entry on each side.
                If Main.Main.ptApplication.PriceInVol Then
                    ask = CType(CType(oq, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.Offer), List(Of FxBPrices.COptionQuote.accountOptionDataCache))(0).volatility.Trader
                    bid = CType(CType(oq, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.BID), List(Of FxBPrices.COptionQuote.accountOptionDataCache))(0).volatility.Trader
                End If
                ' Button state is re-evaluated after a good quote, because it depends on the
                ' quote's no-offer state.
                BuySellButtonEnabled()
            Catch ex As Exception
                ask = -1
                bid = -1
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Cash reads offer and bid from the current price, and both stay 0 when there is none. Options
    ''' ask the quote row for values at the strike and set invalidStrike when none are returned. The
    ''' result is the ask for a buy and the bid for a sell, clamped at 0 and rounded for the
    ''' product.
    ''' </summary>
    Private Function GetDisplayedFillPrice(ByVal isAbuy As Boolean, ByRef invalidStrike As Boolean) As Double
        invalidStrike = False
        Dim lCompPrice As FxBPricesInterfaces.ICompanyPrices = mApplication.GetCurrentPrice(product)
        Dim last As Double, ask As Double

        If RadioButtonCash.Checked Then

            If lCompPrice IsNot Nothing Then

                ask = lCompPrice.Prices.PriceData(PriceValueTypes.Offer)
                last = lCompPrice.Prices.PriceData(PriceValueTypes.BID)

            End If
        Else

            Dim lTenor As String
            ' The combo is read directly here, so this function must run on the UI thread.
            If IsDate(GetSelectedLookUpItem(cboTenor)) Then
                lTenor = GetSelectedLookUpItem(cboTenor).ToString
            Else
                lTenor = CType(GetSelectedLookUpItem(cboTenor), PTListItem(Of ExpiryDisplay)).valueObject.tenor
            End If

            Dim lType As fxbOptionType = If(RadioButtonPut.Checked, fxbOptionType.PUT, fxbOptionType.CALL)


            mOptionQuoteRow.Initialize(lTenor, lCompPrice, Main.Main.ptApplication.GetServerTime)
            Dim lValsGot = mOptionQuoteRow.GetOptionValues(NumericUpDownStrike.Value, ask, last, lType, mOpenPosition, False, Date.MinValue)
            If Not lValsGot Then
                invalidStrike = True
            End If

        End If

        If isAbuy Then
            GetDisplayedFillPrice = ask
        Else
            GetDisplayedFillPrice = last
        End If
        If GetDisplayedFillPrice < 0 Then
            'Crypto pairs in cfds do not allow negative prices
            GetDisplayedFillPrice = 0
        End If

        Return Format.RoundPrice(GetDisplayedFillPrice, product)
    End Function
    ''' <summary>
    ''' First offsets the open position's fill price and writes the result into NumericUpDownLimit
    ''' for ValidStopLimit to check. If that fails, it recomputes from the current displayed fill
    ''' price and returns that value without writing it to the control. It requires an open position
    ''' and a selected order type.
    ''' </summary>
    Private Function GetStopLimitValueForClose(ByRef last As Double) As Double
        Dim lType As BridgeTraderInterfaces.BridgeTraderOrderType = CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject

        Dim val As Double = GetStopLimitValue(mOpenPosition.Filled, mOpenPosition.Product, CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject, PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER)
        NumericUpDownLimit.Value = val

        If ValidStopLimit(lType, IsBuy, mOpenPosition.Filled, NumericUpDownLimit, mOperation, False) Then
            Return val
        Else
            Dim invStrike As Boolean
            Dim lastFill As Double = GetDisplayedFillPrice(IsBuy, invStrike)
            val = GetStopLimitValue(lastFill, mOpenPosition.Product, CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject, PTOrderOperationType.AMMEND_LIMIT_PRICE_ORDER)

            Return val
        End If

    End Function

#End Region



End Class
End Namespace
