' Builds and refreshes an order ticket for cash (spot) and option orders. InitializeForm records
' the open position, the account and the operation, runs UpdateExpiry, and then fills the product,
' order-type, size, limit, expiry and strike controls. It then sets which controls are enabled for
' that operation. The IsOption, IsBuy and IsSell properties derive the order's kind from
' mOperation, and for close and change orders from mOpenPosition. InitializeControls fills its
' combos only once, guarded by mInitializeControls, and OnLoadCore later applies any pending
' spot-limit request. UpdateLanguage refills the combos and keeps their selected indexes, and
' closing the form detaches the account handler.
Imports System.Collections.Generic
Imports System.Linq
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Main
Imports ProTrader.Models
Imports ProTrader.Models.Application
Imports ProTrader.config
Imports ProTrader.Controls
Imports FxBPricesInterfaces
Imports ptMain = ProTrader.Main.Main

Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements IOrderForm

#Region " Properties "

    ' Helper Properties to make code more readable
    Private ReadOnly Property IsOption() As Boolean
        Get
            ' Close and change orders take option-ness from the position being acted on. A cash
            ' jump ticket is an option while Call or Put is checked. Every other operation is
            ' fixed by its type.
            Select Case mOperation
                Case PTOrderOperationType.close
                    '23/06/08 When closin position is an Option
                    Return mOpenPosition IsNot Nothing AndAlso mOpenPosition.isOption
                Case PTOrderOperationType.buySpot : Return False
                Case PTOrderOperationType.buyCall : Return True
                Case PTOrderOperationType.CashBuySellJump : Return RadioButtonCall.Checked Or RadioButtonPut.Checked
                Case PTOrderOperationType.SpotBuySellJump : Return False
                Case PTOrderOperationType.optionBuySellJump : Return True
                Case PTOrderOperationType.sellSpot : Return False
                Case PTOrderOperationType.sellCall : Return True
                Case PTOrderOperationType.change
                    Return mOpenPosition IsNot Nothing AndAlso mOpenPosition.isOption
                Case Else : Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A close order takes the opposite side of its position, so closing a sell position is a buy.
    ''' The jump operations fall through to Not IsSell, and IsSell returns False for them, so they
    ''' count as buys.
    ''' </summary>
    Private ReadOnly Property IsBuy() As Boolean
        Get
            Select Case mOperation
                Case PTOrderOperationType.close : Return mOpenPosition IsNot Nothing AndAlso mOpenPosition.isSell
                Case PTOrderOperationType.buySpot : Return True
                Case PTOrderOperationType.buyCall : Return True
                ' A change keeps an opening order's side; a closing order's row carries the side of
                ' the position it closes, so its change takes the other side.
                Case PTOrderOperationType.change : Return mOpenPosition IsNot Nothing AndAlso (mOpenPosition.isSell Xor mOpenPosition.isOpen)
                Case Else : Return Not Me.IsSell
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Mirrors IsBuy, but any operation not listed returns False rather than deferring back to
    ''' IsBuy, so the two properties never call each other in a loop.
    ''' </summary>
    Private ReadOnly Property IsSell() As Boolean
        Get
            Select Case mOperation
                Case PTOrderOperationType.close : Return mOpenPosition IsNot Nothing AndAlso mOpenPosition.isBuy
                Case PTOrderOperationType.sellSpot : Return True
                Case PTOrderOperationType.sellCall : Return True
                Case PTOrderOperationType.change : Return mOpenPosition IsNot Nothing AndAlso (mOpenPosition.isBuy Xor mOpenPosition.isOpen)
                Case Else : Return False
            End Select
        End Get
    End Property

    ' Tells if it is BUY OR SELL jump Order
    Private ReadOnly Property IsBuyOrSell() As Boolean
        Get
            ' True only for the three jump operations, where one ticket can place either side.
            Select Case mOperation
                Case PTOrderOperationType.SpotBuySellJump : Return True
                Case PTOrderOperationType.optionBuySellJump : Return True
                Case PTOrderOperationType.CashBuySellJump : Return True
                Case Else : Return False
            End Select
        End Get
    End Property
    Private ReadOnly Property thereIsNoOfferThisExpiry As Boolean
        Get
            ' Non-option tickets return False without reading mOptionQuoteRow.
            If Not IsOption Then Return False
            Return mOptionQuoteRow.noOfferThisExpiry
        End Get
    End Property
#End Region

#Region " Functions & Procedures "
    ''' <summary>
    ''' The account-manager settings are applied on every call. The combo and range setup runs only
    ''' while mInitializeControls is still True. This method is called from
    ''' InitializeFormCashAndOption and again from OnLoadCore.
    ''' </summary>
    Private Sub InitializeControls()

        If Not Me.DesignMode Then

            ' Copies the product combo's current enabled state. InitializeFormVisibility disables
            ' the combo for close and change, so the later call from OnLoadCore picks that up.
            AccountSelector.Enabled = cboProduct.Enabled

            With Me.mAccountManager
                ' The office selector appears only for new orders placed by users who are neither
                ' an office nor an office employee.
                .OfficeIsVisible = Not (mOperation = PTOrderOperationType.close) And Not (mOperation = PTOrderOperationType.change) And Not PTUser.currentUser.isOffice And Not (PTUser.currentUser.isOfficeEmployee)
                ' Close and change orders show the person as text, fixed to the position's
                ' account. This path needs mOpenPosition to be set for those operations.
                .PersonIsTextBox = (mOperation = PTOrderOperationType.close) Or (mOperation = PTOrderOperationType.change)
                If mOperation = PTOrderOperationType.close Or mOperation = PTOrderOperationType.change Then
                    .SelectedPerson = mOpenPosition.AccountNumber
                ElseIf PTUser.currentUser.isCustomer Then
                    ' Customers are preselected to their own ID. Other users of new orders get no
                    ' preselection here.
                    .SelectedPerson = PTUser.currentUser.ID
                End If
            End With

            If mInitializeControls Then

                ' The flag is cleared first, so the block below never runs a second time for this
                ' form.
                mInitializeControls = False

                Models.PTListItem(Of String).SetControl(cboProduct, mApplication.companySymbols, -1)

                FillOrderTypeCombo()
                ' Starts on the first entry built by FillOrderTypeCombo, whose order is market,
                ' stop, limit, then exercise, limited to whichever were allowed.
                cboOrderType.SelectedIndex = 0

                RadioButtonCash.Checked = True
                ' Setting Checked in code does not raise Click, so the handler is called directly.
                ' It disables tenor and strike and refreshes the price and commission.
                RadioButtonCash_Click(Me, Nothing)

                ' The limit and both contingent prices share the range 0 to mMAX_VALUE.
                NumericUpDownLimit.Maximum = mMAX_VALUE
                NumericUpDownLimit.Minimum = 0

                NumericUpDownContStop.Maximum = mMAX_VALUE
                NumericUpDownContStop.Minimum = 0

                NumericUpDownContLimit.Maximum = mMAX_VALUE
                NumericUpDownContLimit.Minimum = 0
                ' The time-in-force combo starts with the kind of list FillExtCombos gives it, empty.
                PTListItem(Of BridgeTraderTimeInForce).SetControl(cboOrderTypeExt, New List(Of PTListItem(Of BridgeTraderTimeInForce)))
                ' Time in force and the limit price start disabled.
                cboOrderTypeExt.Enabled = False
                NumericUpDownLimit.Enabled = False

                ' Tag holds the localized captions that SetLanguage stored, so the buttons show
                ' the plain Buy and Sell text.
                ButtonBuy.Text = CType(ButtonBuy.Tag, String)
                ButtonSell.Text = CType(ButtonSell.Tag, String)

                SetStatus("")

                ' The size step selector defaults to the "one" option.
                RadioButtonOne.Checked = True
                RadioButtonTen.Checked = False
                RadioButtonHundred.Checked = False


            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the order-type list from the ALLOW_POSITION_TYPES product setting, read for the
    ''' current bridge user. Each type is offered when any of its ids appears in that string.
    ''' </summary>
    Private Sub FillOrderTypeCombo()
        Dim optionModelResult = New List(Of PTListItem(Of BridgeTraderOrderType))

        Dim resultList As List(Of PTListItem(Of BridgeTraderOrderType))
        ' resultList and optionModelResult point to the same list.
        resultList = optionModelResult

        Dim configResult As String = Main.ptApplication.bridgeTrader.RemotingClient.Configuration().GetConfigurationString(Main.ptApplication.bridgeTrader.UserID, "", "PRODUCT_SETTINGS", "ALLOW_POSITION_TYPES", "")

        ' Contains tests for a substring. For example, a setting of "10" contains "1", so the
        ' market type is added, and for a close order it also matches the exercise id "10".
        If configResult.Contains("1") Then
            resultList.Add(New PTListItem(Of BridgeTraderOrderType)(
                                                     BridgeTraderOrderType.marketOrder,
                                                           mStrings.GetValue("lbl.order.market")))
        End If

        ' Stop is offered when the setting contains 3, 2 or 7.
        If {CStr(3), CStr(2), CStr(7)}.Any(Function(typeId As String) configResult.Contains(typeId)) Then
            resultList.Add(New PTListItem(Of BridgeTraderOrderType)(
                                                 BridgeTraderOrderType.StopOrder,
                                                       mStrings.GetValue("lbl.order.stop")))
        End If

        ' Limit is offered when the setting contains 5, 4 or 8.
        If {CStr(5), CStr(4), CStr(8)}.Any(Function(typeId As String) configResult.Contains(typeId)) Then
            resultList.Add(New PTListItem(Of BridgeTraderOrderType)(
                                                 BridgeTraderOrderType.LimitOrder,
                                                       mStrings.GetValue("lbl.order.limit")))
        End If

        Dim exerciseTypes As String() = {CStr(10), CStr(11), CStr(9), CStr(12)}
        ' Exercise is offered only on close tickets, and only when one of ids 9 to 12 appears.
        If mOperation = PTOrderOperationType.close And
        exerciseTypes.Any(Function(typeId As String) configResult.Contains(typeId)) Then
            resultList.Add(New PTListItem(Of BridgeTraderOrderType)(
                                                 BridgeTraderOrderType.exercise,
                                                       mStrings.GetValue("lbl.order.excercise")))
        End If

        Models.PTListItem(Of BridgeTraderOrderType).SetControl(cboOrderType, resultList, -1)
    End Sub

    ' Initialize Form depending on product type (Cash Or Option)
    Private Sub InitializeFormCashAndOption(ByVal initialProduct As String)
        ' Runs InitializeControls first so the product combo is filled before initialProduct is
        ' matched against it.
        InitializeControls()

        If initialProduct <> "" Then

            ' Matches on the item value. If nothing matches, the current selection is left as it
            ' is.
            For Each item As Models.PTListItem(Of String) In cboProduct.Items
                If item.value = initialProduct Then
                    cboProduct.SelectedIndex = cboProduct.Items.IndexOf(item)
                    Exit For
                End If
            Next
        End If

        ' The application quantity limit is the default ceiling. Close and change orders narrow it
        ' below.
        NumericUpDownSize.Maximum = mApplication.QuantityLimit

        If mOperation = PTOrderOperationType.close Or mOperation = PTOrderOperationType.change Then
            ' Group order forms skip the position-based size.
            If Not mIsGroupOrderForm Then
                Dim size As Int64 = mOpenPosition.Quantity
                Dim max As Int64 = 0
                ' For a close, the maximum is the position's quantity. For a change to a closing
                ' order, the maximum is the quantity of the open position it refers to, looked up
                ' by position number. A change to an opening order keeps the application limit.
                If mOperation = PTOrderOperationType.close Then
                    max = size
                ElseIf Not mOpenPosition.isOpen Then
                    Dim pos As IBTPosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                    If pos IsNot Nothing Then max = pos.Quantity
                End If
                ' A maximum of 0 leaves the application limit in place. Worked case: closing a 500
                ' position sets both the maximum and the value to 500. The maximum is set before
                ' the value so the value falls within the new range.
                If max > 0 Then NumericUpDownSize.Maximum = max
                NumericUpDownSize.Value = size
            End If
        Else
            ' A positive custom size from the caller wins over the account's default order size.
            If mCustomOrderSize > 0 Then
                NumericUpDownSize.Value = CLng(mCustomOrderSize)
            Else
                NumericUpDownSize.Value = CLng(mUserAcc.tradingDefaults.orderSize)
            End If
        End If

        If mOperation = PTOrderOperationType.change Then
            ' The decimal increment is set from the product before the requested price is loaded
            ' into the limit control.
            SetLimitIncrement(ApplicationModel.GetSymbolDecimalPlaces(Me.product), NumericUpDownLimit)
            NumericUpDownLimit.Value = CDec(mOpenPosition.RequestedPrice.Value)
        Else
            If mCreatedByWorkspaceLoad Then
                NumericUpDownLimit.Minimum = 0
            End If
            NumericUpDownLimit.Value = 0
        End If

        ' Strike updates are turned off only when the position is a spot position.
        If mOpenPosition Is Nothing Then
            mUpdateStrikeParam = True
        Else
            If mOpenPosition.isSpot Then
                mUpdateStrikeParam = False
            Else
                mUpdateStrikeParam = True
            End If
        End If

        Me.mPreviousProduct = ""
        ' Commission override starts cleared, unchecked and hidden.
        TextBoxCommission.Text = ""
        CheckBoxCommission.Checked = False
        TextBoxCommission.Visible = False

        ' Runs last, so the order type is copied from the position after size and limit are in
        ' place.
        If mOperation = PTOrderOperationType.change Then SetTypeFromOpenPosition()

    End Sub

    ''' <summary>
    ''' Sets the radio buttons directly, without running the Click handler.
    ''' </summary>
    Private Sub InitializeFormCash()

        RadioButtonCash.Checked = True

        RadioButtonPut.Checked = False
        RadioButtonCall.Checked = False

    End Sub

    ''' <summary>
    ''' For close and change orders, call or put follows the position and the optionType argument is
    ''' ignored.
    ''' </summary>
    Private Sub InitializeFormOption(ByVal optionType As fxbOptionType, ByVal tenor As String, ByVal strike As Double)
        RadioButtonCash.Checked = False

        If mOperation = PTOrderOperationType.close Or mOperation = PTOrderOperationType.change Then
            RadioButtonCall.Checked = Not mOpenPosition.isPut
            RadioButtonPut.Checked = mOpenPosition.isPut
        Else
            RadioButtonCall.Checked = (optionType = fxbOptionType.fxbOptionCall)
            RadioButtonPut.Checked = (optionType = fxbOptionType.fxbOptionPut)
        End If

        ' Close and change orders replace the expiry list with the single entry built from the
        ' position's date and select it. A position without an expiry date leaves nothing
        ' selected.
        If OperationType = PTOrderOperationType.close Or OperationType = PTOrderOperationType.change Then
            If mOpenPosition.ExpirationDate <> Nothing Then
                Models.PTListItem(Of ExpiryDisplay).SetControl(cboTenor, GetExpiryForCloseOrder(), 0)
            Else
                cboTenor.SelectedIndex = -1
            End If
        Else
            ' A new order opened from a position selects the expiry whose value matches that
            ' position's date string.
            If mOpenPosition IsNot Nothing AndAlso (mOpenPosition.ExpirationDate <> Nothing) Then
                For Each item As PTListItem(Of ExpiryDisplay) In cboTenor.Items
                    If item.value = mOpenPosition.ExpirationDate.ToString() Then
                        cboTenor.SelectedIndex = cboTenor.Items.IndexOf(item)
                        Exit For
                    End If
                Next
            Else
                If cboTenor.Items.Count > 0 Then
                    ' When a tenor longer than one character is given, the quote row is
                    ' initialized with the current price and server time, the quote for the strike
                    ' is fetched, and the matching tenor is selected. An empty or one-character
                    ' tenor selects the first expiry.
                    If tenor.Length > 1 Then

                        mOptionQuoteRow.Initialize(tenor, mApplication.GetCurrentPrice(product), mApplication.GetServerTime())

                        mOptionQuote = mOptionQuoteRow.GetOptionQuote(optionType, strike, False, Date.MinValue)

                        For Each item As PTListItem(Of ExpiryDisplay) In cboTenor.Items
                            If item.valueObject.tenor = tenor Then
                                cboTenor.SelectedIndex = cboTenor.Items.IndexOf(item)
                                Exit For
                            End If
                        Next
                    Else
                        cboTenor.SelectedIndex = 0
                    End If

                End If
            End If
        End If

        ' A position's strike overrides the argument. A strike of 0 leaves the strike control
        ' unchanged.
        If mOpenPosition IsNot Nothing Then strike = mOpenPosition.Strike
        If strike <> 0 Then NumericUpDownStrike.Value = CDec(strike)

    End Sub

    ''' <summary>
    ''' The product can be changed only for new orders. Worked case: buySpot enables Cash and
    ''' disables Call, Put, tenor and strike. A cash jump enables all three radios.
    ''' </summary>
    Private Sub InitializeFormVisibility()
        'if option  = show else  = hide

        Me.BuySellButtonEnabled()

        cboProduct.Enabled = OperationType <> PTOrderOperationType.close And OperationType <> PTOrderOperationType.change

        RadioButtonCash.Enabled = cboProduct.Enabled And (Not IsOption Or mOperation = PTOrderOperationType.CashBuySellJump)
        RadioButtonCall.Enabled = cboProduct.Enabled And (IsOption Or mOperation = PTOrderOperationType.CashBuySellJump)
        RadioButtonPut.Enabled = RadioButtonCall.Enabled

        cboTenor.Enabled = RadioButtonCall.Enabled
        NumericUpDownStrike.Enabled = RadioButtonCall.Enabled

        ' Re-running the cash handler resets a cash jump ticket to Cash, with tenor and strike
        ' disabled.
        If mOperation = PTOrderOperationType.CashBuySellJump Then Me.RadioButtonCash_Click(Me, Nothing)

    End Sub


    ''' <summary>
    ''' Infinity means no requested price was given. Only spot operations select the third
    ''' order-type entry, copy the requested price into the limit control and lock out Call and Put.
    ''' </summary>
    Private Sub ProcessOpenAsSpotLimitOrder()
        If Double.IsInfinity(mRequestedPriceForSpotLimit) Then Exit Sub
        If mOperation = PTOrderOperationType.buySpot OrElse mOperation = PTOrderOperationType.sellSpot OrElse mOperation = PTOrderOperationType.SpotBuySellJump Then
            cboOrderType.SelectedIndex = 2
            NumericUpDownLimit.Value = CDec(mRequestedPriceForSpotLimit)
            RadioButtonCall.Enabled = False
            RadioButtonPut.Enabled = False
        End If
    End Sub

#End Region

#Region " Accounts "

    ' Load the account number given as parameter
    Private Sub LoadAccount(ByVal strPersonNumber As String)
        ' Rebinds only when the account number changes. The old account's Update handler is
        ' removed so it no longer updates this form. An empty number leaves mAccount as Nothing.
        If mAccount Is Nothing OrElse mAccount.AccountNumber <> strPersonNumber Then

            If mAccount IsNot Nothing Then RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
            mAccount = Nothing

            If Len(strPersonNumber) > 0 Then
                mAccount = mApplication.bridgeTrader.Accounts.GetAccount(strPersonNumber)
                AddHandler mAccount.Update, AddressOf Account_OnUpdate
            End If

        End If
    End Sub
#End Region

#Region " Form Initialization "

    ' For spot only
    Public Overloads Sub InitializeForm(ByVal operationType As PTOrderOperationType, ByVal requestedPriceSpotLimit As Double, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0) Implements IOrderForm.InitializeForm
        ' The flag and price are consumed later by OnLoadCore through ProcessOpenAsSpotLimitOrder.
        mOpenAsSpotLimitOrder = True
        mRequestedPriceForSpotLimit = requestedPriceSpotLimit
        InitializeForm(operationType, product, customOrderSize)
    End Sub

    ' For cash and options
    ' The default values open a Cash BUY ticket
    Public Overloads Sub InitializeForm(ByVal operationType As PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As IBTOpenPosition = Nothing, Optional ByVal optionType As fxbOptionType = fxbOptionType.fxbOptionCall, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "") Implements IOrderForm.InitializeForm

        If Me.DesignMode Then Exit Sub

        Dim personNumber As String

        Try
            ' The Finally block restores the cursor even if a step throws.
            Me.Cursor = Cursors.WaitCursor

            ' Localized strings are loaded first because the combos and titles built below read
            ' them.
            SetLanguage()

            If Me.mIsGroupOrderForm Then
                LoadAccount(mDefaultPerson)
            End If

            mOpenPosition = position
            mCustomOrderSize = customOrderSize

            ' Outside group forms, the position's order number is kept and its account is loaded.
            If mOpenPosition Is Nothing = False And Me.mIsGroupOrderForm = False Then

                mOrderNumber = mOpenPosition.OrderNumber
                personNumber = mOpenPosition.AccountNumber

                LoadAccount(personNumber)

            End If

            mUserAcc = ptMain.config.GetAccountInfo(PTUser.currentUser)

            ' With buy-and-sell enabled, buySpot and sellSpot become SpotBuySellJump, and buyCall
            ' and sellCall become optionBuySellJump. Worked case: buyCall becomes
            ' optionBuySellJump, which IsOption reports as True and IsBuy reports as True.
            If mUserAcc.tradingDefaults.buyAndSellEnabled Then
                If operationType = PTOrderOperationType.buySpot Or operationType = PTOrderOperationType.sellSpot Then
                    mOperation = PTOrderOperationType.SpotBuySellJump
                ElseIf operationType = PTOrderOperationType.buyCall Or operationType = PTOrderOperationType.sellCall Then
                    mOperation = PTOrderOperationType.optionBuySellJump
                Else
                    mOperation = operationType
                End If
            Else
                mOperation = operationType
            End If

            ' First operation - We need to update expiry combobox
            ' so the if it's a close operationType, the values are
            '  loaded in the combo
            UpdateExpiry()

            InitializeFormCashAndOption(product)

            ' Sets the control default values depending
            ' on the initial values of operationType and optionType
            If IsOption Then
                InitializeFormOption(optionType, tenor, strike)
            Else
                InitializeFormCash()
            End If

            SetCommission()

            InitializeFormVisibility()

            Dim prices As ICompanyPrices = Nothing
            ' Requests a price refresh with no prices object supplied.
            UpdatePrice(prices, True, False)

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

#End Region

#Region " Form Loading "

    ''' <summary>
    ''' Reads mOpenPosition without a null check. Title only calls it when a position is present.
    ''' </summary>
    Protected Overridable ReadOnly Property OrderNumberText() As String
        Get
            Return mOpenPosition.OrderNumber.ToString
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Try
                Select Case mOperation
                    Case PTOrderOperationType.close
                        Return mCloseTitle
                    Case PTOrderOperationType.change
                        Return mChangeTitle
                    Case Else

                        ' New orders append the selected product's display text. Any exception
                        ' falls back to the plain create title.
                        If cboProduct.SelectedIndex >= 0 Then
                            Return mCreateTitle_ & DirectCast(cboProduct.SelectedItem, PTListItem(Of String)).display
                        Else
                            Return mCreateTitle
                        End If
                End Select
            Catch ex As Exception
                Return mCreateTitle
            End Try
        End Get

    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Try
                Select Case mOperation
                    Case PTOrderOperationType.close, PTOrderOperationType.change
                        ' Close and change titles add the order number only when a position
                        ' exists.
                        Return Me.DefaultTitle & If(mOpenPosition IsNot Nothing, " " & Me.OrderNumberText, "")
                    Case Else
                        Return Me.DefaultTitle
                End Select
            Catch ex As Exception
                Return Me.DefaultTitle
            End Try
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        ' By this point mInitializeControls is already cleared, so only the account-manager
        ' settings are applied again.
        InitializeControls()
        InitializeFormSize()

        ' Runs after InitializeControls, so the requested spot limit replaces the default
        ' order-type selection.
        If mOpenAsSpotLimitOrder Then
            ProcessOpenAsSpotLimitOrder()
        End If

        mFormLoaded = True

    End Sub

    Private Sub PTFormOrder_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        Try

            ' A cancelled close leaves everything attached.
            If e.Cancel = True Then Exit Sub

            mClosing = True
            Me.Cursor = Cursors.WaitCursor

            ' Detaching here stops the account from raising Update into a closed form.
            If mAccount IsNot Nothing Then RemoveHandler mAccount.Update, AddressOf Account_OnUpdate

            AccountSelector.Dispose()
            mOrder.Dispose()

            If Not String.IsNullOrEmpty(Me.product) Then
                ' Resets the throttle for this ticket's product, but only when one was chosen.
                Main.ptApplication.ThrottleResetToDefault(Me.product)
            End If

            Me.Cursor = Cursors.Default

        Catch ex As Exception

            ' Any failure during cleanup is logged and the cursor is still restored.
            Me.Cursor = Cursors.Default
            mMsgBox.LogErrorMsg(ex)

        End Try

    End Sub

#End Region

#Region " Colors & Language "
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()

        ' Only close tickets get the close background color. Change tickets use the open color.
        If mOperation = PTOrderOperationType.close Then
            Me.BackColor = ptMain.workspace.styles.orderForm.backColorCloseTicketTopGradientColor.ToColor
        Else
            Me.BackColor = ptMain.workspace.styles.orderForm.backColorOpenTicketTopGradientColor.ToColor
        End If

        GroupBoxCash.ApplyGroupBoxStyle()
        GroupBoxOption.ApplyGroupBoxStyle()
        GroupBoxProduct.ApplyGroupBoxStyle()
        GroupBoxSize.ApplyGroupBoxStyle()
        GroupBoxType.ApplyGroupBoxStyle()

        Me.MaximizeBox = False
        ' Only close tickets hide the minimize button.
        Me.MinimizeBox = Not mOperation = PTOrderOperationType.close
    End Sub

    Private Sub SetLanguage()
        If Not Me.DesignMode Then

            LabelAcc.Text = mStrings.GetValue("lbl.account")

            GroupBoxProduct.Text = mStrings.GetValue("lbl.product")
            GroupBoxCash.Text = mStrings.GetValue("lbl.cash")
            GroupBoxOption.Text = mStrings.GetValue("lbl.order.option")
            RadioButtonCall.Text = mStrings.GetValue("lbl.call")
            RadioButtonPut.Text = mStrings.GetValue("lbl.put")
            LabelTenor.Text = mStrings.GetValue("lbl.expiry")
            LabelStrike.Text = mStrings.GetValue("lbl.strike")
            GroupBoxSize.Text = mStrings.GetValue("lbl.size")

            GroupBoxType.Text = mStrings.GetValue("lbl.order.type")

            LabelAt.Text = mStrings.GetValue("lbl.requested.at.symbol")

            ButtonBuy.Text = mStrings.GetValue("button.buy")
            ButtonSell.Text = mStrings.GetValue("button.sell")
            ButtonDismiss.Text = mStrings.GetValue("button.close.window")

            CheckBoxCommission.Text = mStrings.GetValue("lbl.commission.override")
            CheckBoxContingent.Text = mStrings.GetValue("lbl.place.a.contingent.order.if.filled")
            CheckBoxContingentStop.Text = mStrings.GetValue("lbl.contingent.stop.requested.at")
            CheckBoxContingentLimit.Text = mStrings.GetValue("lbl.contingent.limit.requested.at")
            lblOneCancelsOther.Text = mStrings.GetValue("lbl.one.cancels.other")


            ' The localized captions are stored in Tag so InitializeControls and UpdateLanguage
            ' can restore them from there.
            ButtonBuy.Tag = ButtonBuy.Text
            ButtonSell.Tag = ButtonSell.Text

            Me.mAtSymbol = mStrings.GetValue("lbl.at.symbol")
            Me.mCommissionLbl = mStrings.GetValue("lbl.commission")

            Me.mNoOfferThisExpiry = mStrings.GetValue("no.offer.this.expiry")

            SetTitleStrings()

        End If

    End Sub

    Public Overrides Sub UpdateLanguage()
        SetLanguage()

        ' to set order types according to language
        Dim orderType1Ix As Integer = cboOrderType.SelectedIndex
        Dim orderType1ExtIx As Integer = cboOrderTypeExt.SelectedIndex
        Dim orderType2Ix As Integer = cboOrderTypeContStopExt.SelectedIndex
        Dim orderType3Ix As Integer = cboOrderTypeContLimitExt.SelectedIndex

        FillOrderTypeCombo()

        cboOrderType.SelectedIndex = orderType1Ix
        cboOrderTypeExt.SelectedIndex = orderType1ExtIx
        cboOrderTypeContStopExt.SelectedIndex = orderType2Ix
        cboOrderTypeContLimitExt.SelectedIndex = orderType3Ix


        ButtonBuy.Text = CType(ButtonBuy.Tag, String)
        ButtonSell.Text = CType(ButtonSell.Tag, String)

        ' The tenor selection is also kept by index across the rebuild.
        Dim ix As Integer = cboTenor.SelectedIndex
        clearComboExpiry()
        Dim expiryList As List(Of PTListItem(Of ExpiryDisplay)) = Nothing

        Select Case OperationType
            Case PTOrderOperationType.close, PTOrderOperationType.change
                expiryList = GetExpiryForCloseOrder()
            Case Else
                ' New orders reload the product's expiry list. With no product, the cleared combo
                ' stays empty.
                If Not String.IsNullOrEmpty(product) Then
                    expiryList = Main.ptApplication.ExpiryList(product)
                End If
        End Select

        If expiryList IsNot Nothing Then
            Models.PTListItem(Of ExpiryDisplay).SetControl(cboTenor, expiryList, ix)
        End If

        RefreshNumericDropDown(Me.NumericUpDownStrike)
        RefreshNumericDropDown(Me.NumericUpDownLimit)
        RefreshNumericDropDown(Me.NumericUpDownContStop)
        RefreshNumericDropDown(Me.NumericUpDownContLimit)

        ' The base class is updated last, after this form's controls are relabeled.
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Returns one entry holding the position's expiry, formatted with the localized option-sheet
    ''' date pattern, or Nothing when the position has no expiry date.
    ''' </summary>
    Private Function GetExpiryForCloseOrder() As List(Of PTListItem(Of ExpiryDisplay))
        Dim expiryList As List(Of PTListItem(Of ExpiryDisplay))

        ' Comparing with Nothing tests for the default Date value.
        If mOpenPosition.ExpirationDate <> Nothing Then
            Dim availableExpiracies = mOpenPosition.ExpirationDate
            Dim availableExpAmericanTime As String = availableExpiracies.ToString(ptMain.Strings.GetValue("other.format.option.sheet.date.pattern"))

            Dim expiry As New ExpiryDisplay With {
                .tenor = availableExpAmericanTime
                }
            expiryList = New List(Of PTListItem(Of ExpiryDisplay)) From {
                New Models.PTListItem(Of ExpiryDisplay)(expiry, expiry.tenor)
            }
        Else
            expiryList = Nothing
        End If
        Return expiryList
    End Function

#End Region

#Region " Events "
    ''' <summary>
    ''' Shared by the option radio handlers. It enables tenor and strike, turns strike updates back
    ''' on, and refreshes the price only when a product is set.
    ''' </summary>
    Private Sub RadioButtonCallOrPut()

        cboTenor.Enabled = True
        NumericUpDownStrike.Enabled = True

        mUpdateStrikeParam = True

        If Not String.IsNullOrEmpty(product) Then
            Dim prices As ICompanyPrices = Nothing
            UpdatePrice(prices, False, False)
        End If

        SetCommission()

        Me.BuySellButtonEnabled()

    End Sub

    ''' <summary>
    ''' The radios are set by hand so that exactly one of Cash, Call and Put is checked.
    ''' </summary>
    Protected Overridable Sub RadioButtonCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCall.Click

        RadioButtonCall.Checked = True
        RadioButtonCash.Checked = False
        RadioButtonPut.Checked = False

        RadioButtonCallOrPut()

    End Sub

    ''' <summary>
    ''' Mirrors the call handler but disables tenor and strike and leaves mUpdateStrikeParam
    ''' unchanged.
    ''' </summary>
    Protected Overridable Sub RadioButtonCash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCash.Click

        RadioButtonCall.Checked = False
        RadioButtonCash.Checked = True
        RadioButtonPut.Checked = False

        cboTenor.Enabled = False
        NumericUpDownStrike.Enabled = False

        If Not String.IsNullOrEmpty(product) Then
            Dim prices As ICompanyPrices = Nothing
            UpdatePrice(prices, False, False)
        End If

        SetCommission()

        Me.BuySellButtonEnabled()

    End Sub

#End Region

End Class

End Namespace
