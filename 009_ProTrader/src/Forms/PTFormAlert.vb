' Edits one price alert for a product, as either a cash level or a call/put option with an expiry
' and a strike, and stores the user's limit price together with a buy or sell direction. Live
' quotes come in through OnFormUpdatePriceCore, which is moved onto the UI thread and filtered to
' the selected product. It then refreshes the expiry list, the strike range, the last bid/ask,
' whether Buy/Sell are enabled, and the price labels. Product, radio and expiry handlers mostly
' raise one-shot flags (mUpdateStrikeParam, mSetDefaultPrice, mResetBuySellButtons) and push the
' current quote, so the update path applies them. Buy/Sell validate the input, write it into Alert
' and close the form with OK.
Imports Models
Imports ProTrader.Controls

Namespace Forms
Public Class PTFormAlert
    Inherits PTFormPrices


#Region "constant"

    ''' <summary>
    ''' Used as the upper bound for both the limit and the strike spinners whenever no narrower
    ''' range is known yet.
    ''' </summary>
    Private mMAX_VALUE As Integer = 2000000000

#End Region


#Region "private"

	''' <summary>
	''' Short name of the selected product. It is empty when nothing is selected, and every price
	''' fetch in this form is skipped or filtered against it.
	''' </summary>
	Private mProduct As String
    ''' <summary>
    ''' Localized captions captured in SetLanguage. The limit handlers prefix them to the formatted
    ''' limit price on the Buy/Sell buttons.
    ''' </summary>
    Private mBuyAt As String
    Private mSellAt As String

    ''' <summary>
    ''' Shared option-quote helper. Each user re-initializes it with the selected tenor, the current
    ''' company prices and the server time before reading from it, so its state always reflects the
    ''' last caller.
    ''' </summary>
    Private mOptionQuoteRow As New Base.PTOptionQuoteRow(Main.Main.ptApplication)
    ''' <summary>
    ''' One-shot flag: when set, the next price update rebuilds the strike increment and range
    ''' through UpdateStrike and then clears it.
    ''' </summary>
    Private mUpdateStrikeParam As Boolean = False
    Private mFormLoaded As Boolean = False

    Private mLastPrice As Double
    ''' <summary>
    ''' Last bid/ask seen for the current mode: the underlying's quote for cash, or the option quote
    ''' at the current strike otherwise. ValidateAndSave compares the limit against them and records
    ''' them on the alert.
    ''' </summary>
    Private mLastBid As Double
    Private mLastAsk As Double
    ''' <summary>
    ''' One-shot flag: the next price update recomputes whether Buy/Sell are enabled and then clears
    ''' it.
    ''' </summary>
    Private mResetBuySellButtons As Boolean

    ''' <summary>
    ''' One-shot flag: the next price update copies mDefaultValue into the limit spinner.
    ''' InitializeControls clears it so a saved alert price is not overwritten.
    ''' </summary>
    Private mSetDefaultPrice As Boolean = False
    ''' <summary>
    ''' Candidate limit value. Price updates set it to the last traded price for cash or the last
    ''' bid for options, and InitializeControls sets it to the saved alert price.
    ''' </summary>
    Private mDefaultValue As Double
    Private mDisposing As Boolean = False

#End Region


#Region "constructor"

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)

        '> ce call est requis par le concepteur Windows Form.
        InitializeComponent()

        '> Ajoutez tout code d'initialisation après l'appel InitializeComponent
        If Main.Main.workspace IsNot Nothing Then
            ' Re-runs UpdateLanguage whenever the workspace switches language, so the captions and
            ' expiry texts follow it.
            AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If
        mFormBorderStyle = FormBorderStyle
    End Sub

#End Region


#Region "property"

    ''' <summary>
    ''' Must be assigned before the form loads, because InitializeControls reads it to preselect the
    ''' product, mode, expiry, strike and price, and ValidateAndSave overwrites it.
    ''' </summary>
    Public Property Alert() As Base.PTPriceAlert

#End Region


#Region "implementation"

    ''' <summary>
    ''' Sets the limit precision and step: 4 or more decimals gives a step of 0.0001, and anything
    ''' less gives 0.01. The minimum is raised to that step, so the spinner cannot go down to zero.
    ''' </summary>
    Private Sub SetLimitIncrement( _
    ByVal decimalPlaces As Integer)

        NumericUpDownLimit.DecimalPlaces = decimalPlaces
        If NumericUpDownLimit.DecimalPlaces >= 4 Then
            NumericUpDownLimit.Increment = New Decimal(1, 0, 0, False, 4)
        Else
            NumericUpDownLimit.Increment = New Decimal(1, 0, 0, False, 2)
        End If
        NumericUpDownLimit.Minimum = NumericUpDownLimit.Increment

    End Sub

    Private Sub PTFormAlert_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If e.Cancel Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Applies the localized strings to every caption and also caches the Buy/Sell prefixes. It
    ''' must run before InitializeControls, which copies those prefixes onto the buttons.
    ''' </summary>
    Private Sub SetLanguage()

        GroupBoxProduct.Text = mStrings.GetValue("lbl.product")
        GroupBoxCash.Text = mStrings.GetValue("lbl.cash")
        GroupBoxOption.Text = mStrings.GetValue("lbl.order.option")
        RadioButtonCall.Text = mStrings.GetValue("lbl.call")
        RadioButtonPut.Text = mStrings.GetValue("lbl.put")
        LabelExpiry.Text = mStrings.GetValue("lbl.expiry")
        LabelStrike.Text = mStrings.GetValue("lbl.strike")
        GroupBoxAlert.Text = mStrings.GetValue("lbl.alert")

        ButtonBuy.Text = mStrings.GetValue("button.alert.buy.at")
        ButtonSell.Text = mStrings.GetValue("button.alert.sell.at")
        ButtonDismiss.Text = mStrings.GetValue("button.close.window")

        mBuyAt = mStrings.GetValue("button.alert.buy.at")
        mSellAt = mStrings.GetValue("button.alert.sell.at")

    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        GroupBoxAlert.ApplyGroupBoxStyle()
        GroupBoxCash.ApplyGroupBoxStyle()
        GroupBoxOption.ApplyGroupBoxStyle()
        GroupBoxProduct.ApplyGroupBoxStyle()
    End Sub

#End Region


#Region "window title"

    ''' <summary>
    ''' Base title. Title appends the selected product's display name to it, or returns it alone
    ''' when no product is chosen or reading the selection throws.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.alert")
        End Get
    End Property

    ''' <summary>
    ''' Return the window title
    ''' </summary>
    Public Overrides ReadOnly Property Title() As String
        Get
            Try
                If cboProduct.SelectedIndex < 0 Then
                    Return DefaultTitle
                Else
                    '> Display the product display name
                    Return Me.DefaultTitle & " " & CType(cboProduct.SelectedItem, Models.PTListItem(Of String)).display
                End If
            Catch ex As Exception
                Return Me.DefaultTitle
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The order matters: the strings must exist before InitializeControls copies them, and
    ''' mFormLoaded is set only after the controls hold the alert's values.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        SetLanguage()
        InitializeControls()
        mFormLoaded = True
    End Sub


#Region "buy/sell"

    ''' <summary>
    ''' Shared by the Call and Put handlers. It enables the option inputs and requests a strike
    ''' rebuild. With a product selected, it clears mLastPrice, arms the default-price and button
    ''' flags, and feeds the current quote through OnFormUpdatePrice. UpdateDefaultValue then
    ''' applies whatever mDefaultValue holds after that.
    ''' </summary>
    Private Sub RadioButtonCallOrPut()
        cboExpiry.Enabled = True
		NumericUpDownStrike.Enabled = True
        mUpdateStrikeParam = True

        If mProduct <> "" Then
            mLastPrice = 0
            mSetDefaultPrice = True
            mResetBuySellButtons = True
            Dim price As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
            If price IsNot Nothing Then
                OnFormUpdatePrice(price)
            End If
        End If
        Me.UpdateDefaultValue()
    End Sub

    Private Sub RadioButtonCall_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles RadioButtonCall.Click

        ' The three radios are set explicitly so that exactly one is checked, even when
        ' InitializeControls calls this handler directly.
        RadioButtonCall.Checked = True
        RadioButtonCash.Checked = False
        RadioButtonPut.Checked = False
        RadioButtonCallOrPut()

    End Sub

    ''' <summary>
    ''' Cash mode disables the expiry and strike, which do not apply, and then re-reads the current
    ''' quote so the bid/ask, buttons and default limit switch to the underlying's prices.
    ''' </summary>
    Private Sub RadioButtonCash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCash.Click

        RadioButtonCall.Checked = False
        RadioButtonCash.Checked = True
        RadioButtonPut.Checked = False
        cboExpiry.Enabled = False
        NumericUpDownStrike.Enabled = False

        If mProduct <> "" Then
            mSetDefaultPrice = True
            mResetBuySellButtons = True
            Dim price As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
            If price IsNot Nothing Then
                OnFormUpdatePrice(price)
            End If
        End If
        UpdateDefaultValue()
    End Sub

    Private Sub RadioButtonPut_Click( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles RadioButtonPut.Click

        RadioButtonCall.Checked = False
        RadioButtonCash.Checked = False
        RadioButtonPut.Checked = True
        RadioButtonCallOrPut()

    End Sub

#End Region

    ''' <summary>
    ''' A failed validation has already shown its message and moved focus, so the form stays open.
    ''' On success the alert is written and the form closes with OK. Any exception is shown to the
    ''' user rather than closing the form.
    ''' </summary>
    Private Sub ButtonBuy_Click( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles ButtonBuy.Click

        Try
            If Not ValidateAndSave(True) Then
                Exit Sub
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as Buy, but ValidateAndSave gets False, so the limit is checked against the last
    ''' bid and the alert is stored as a sell.
    ''' </summary>
    Private Sub ButtonSell_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonSell.Click

        Try
            If Not ValidateAndSave(False) Then
                Exit Sub
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Closes with Cancel and leaves Alert untouched.
    ''' </summary>
    Private Sub ButtonDismiss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDismiss.Click

		Me.DialogResult = DialogResult.Cancel
		Me.Close()

    End Sub

#Region "init buttons and controls state"

    ''' <summary>
    ''' Fills the controls from Alert. An empty saved product selects the first symbol. Otherwise
    ''' the symbol whose value matches is searched for, and if none matches the index stays -1, so
    ''' no product is selected.
    ''' </summary>
    Private Sub InitializeControls()

        LabelBuy.Text = ""
        LabelSell.Text = ""
        cboProduct.ClearControl()

        Dim productList As List(Of Models.PTListItem(Of String)) = Main.Main.ptApplication.companySymbols
        If productList IsNot Nothing Then
            Dim productItem As Models.PTListItem(Of String)
            If Alert.productShortName = "" And productList.Count > 0 Then
                productItem = productList.First
            Else
                productItem = (From item As Models.PTListItem(Of String) In productList _
                               Where item.value = Alert.productShortName).FirstOrDefault
            End If
            If productList.Count > 0 Then
                Dim productIndex As Integer = -1
                If productItem IsNot Nothing Then
                    productIndex = productList.IndexOf(productItem)
                End If
                Models.PTListItem(Of String).SetControl(Me.cboProduct, productList, productIndex)
            End If
        End If

        ' Wide range until a real step and minimum are applied. SetLimitIncrement later raises the
        ' minimum above zero.
        NumericUpDownLimit.Maximum = mMAX_VALUE
        NumericUpDownLimit.Minimum = 0
        ButtonBuy.Text = mBuyAt
        ButtonSell.Text = mSellAt

        ' The Click handlers are called directly because they listen to Click, which a
        ' programmatic Checked change does not raise. They apply the mode's enabling and price
        ' refresh.
        If Alert.isCash Then
            RadioButtonCash.Checked = True
            RadioButtonCash_Click(Me, Nothing)
        Else
            If Alert.isPut Then
                RadioButtonPut.Checked = True
                RadioButtonPut_Click(Me, Nothing)
            Else
                RadioButtonCall.Checked = True
                RadioButtonCall_Click(Me, Nothing)
            End If

            '> Must search the right expiry because of tenor like ON
            For index As Integer = 0 To cboExpiry.Items.Count - 1
                ' Matches on the expiry date itself. If no item matches, the expiry selection
                ' keeps whatever the bind produced.
                If CType(cboExpiry.Items(index), Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.expiryDate = Alert.expiry Then
                    cboExpiry.SelectedIndex = index
                    Exit For
                End If
            Next
            ' The saved strike must lie within the strike range set so far, or NumericUpDown
            ' rejects the value.
            NumericUpDownStrike.Value = Alert.strike
        End If

        ' Only a saved alert has a meaningful price. Clearing mSetDefaultPrice stops the next tick
        ' from replacing it with the market default that the radio handlers armed.
        If Alert.productShortName <> "" Then
            mDefaultValue = Alert.price
            mSetDefaultPrice = False
            UpdateDefaultValue()
        End If

    End Sub

#End Region

#Region "update params based on price"

    ''' <summary>
    ''' Acts only when the expiry list is empty. It rebinds the list with the first entry selected
    ''' once a current price exists, and it requests a strike rebuild for the new expiry.
    ''' </summary>
    Private Sub UpdateExpiry()
        If cboExpiry.Items.Count = 0 Then
            mUpdateStrikeParam = True
            cboExpiry.Text = ""
            Dim price As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
            If price IsNot Nothing Then
                BindExpiryDropDown(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the strike step, precision and range for the selected expiry and option type. When
    ''' called off the UI thread, it re-invokes itself on the top-level control if there is one and
    ''' on the form otherwise, then returns. It does nothing without a selected expiry.
    ''' </summary>
    Private Sub UpdateStrike(ByRef price As FxBPricesInterfaces.IPrices)
        If Me.InvokeRequired Then
            If Me.TopLevelControl Is Nothing Then

                'http://social.msdn.microsoft.com/forums/en/vblanguage/thread/bc1ef731-7bbb-43b0-8cef-b17f86d90627
                Me.Invoke(New UpdateStrikeDelegate(AddressOf UpdateStrike), price)
            Else
                Me.TopLevelControl.Invoke(New UpdateStrikeDelegate(AddressOf UpdateStrike), price)
            End If
            Exit Sub
        End If
        If cboExpiry.SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim expiryDate As Date = CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.expiryDate
        Dim optionType As FxBPricesInterfaces.fxbOptionType
        Dim optionQuote As FxBPricesInterfaces.IOptionQuote, optionQuoteLast As FxBPricesInterfaces.IOptionQuote
        Dim optionQuoteRange As FxBPricesInterfaces.IOptionQuoteRange

        If RadioButtonCall.Checked Then
            optionType = FxBPricesInterfaces.fxbOptionType.fxbCall
        Else
            optionType = FxBPricesInterfaces.fxbOptionType.fxbPut
        End If

		Dim companyPrice As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)

        mOptionQuoteRow.Initialize(CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor, companyPrice, Main.Main.ptApplication.GetServerTime)
        NumericUpDownStrike.Increment = New Decimal(mOptionQuoteRow.strikeIncrement)
        ' Precision comes from the length of the step's text. For example, 0.05 gives "0.05", so
        ' 4-2=2 and 2 decimals; 0.0005 gives 6-2=4, so 4 decimals; 1 gives -1, which becomes 2.
        ' Only 2 or 4 decimals are ever used.
        Dim decimalPlaces As Integer = NumericUpDownStrike.Increment.ToString.Length - 2
        If decimalPlaces < 3 Then
            decimalPlaces = 2
        Else
            decimalPlaces = 4
        End If
        NumericUpDownStrike.DecimalPlaces = decimalPlaces
        optionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(optionType, CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor, companyPrice)

		' The quote range is read one position above the row helper's firstRow and lastRow, and
		' those two quotes' strikes become the spinner's minimum and maximum.
		optionQuote = optionQuoteRange.Item(mOptionQuoteRow.firstRow + 1)
		optionQuoteLast = optionQuoteRange.Item(mOptionQuoteRow.lastRow + 1)
		NumericUpDownStrike.Minimum = Convert.ToDecimal(optionQuote.StrikePrice)
		NumericUpDownStrike.Maximum = Convert.ToDecimal(optionQuoteLast.StrikePrice)
		ToolTip.SetToolTip(NumericUpDownStrike, "[" & Utilities.Format.FormatPrice(NumericUpDownStrike.Minimum, price.Symbol, False) & " -> " & Utilities.Format.FormatPrice(NumericUpDownStrike.Maximum, price.Symbol, False) & "]")

        ' In option mode the limit spinner takes the strike's precision, so both spinners step
        ' alike. In cash mode UpdateDefaultValue sets it from the symbol's decimal places instead.
        If Not (RadioButtonCash.Checked) Then
            SetLimitIncrement(NumericUpDownStrike.DecimalPlaces)
        End If

    End Sub

    ''' <summary>
    ''' Looks up the option quote for the current strike, type and expiry and returns its bid and
    ''' ask through ByRef. It uses the same UI-thread marshalling as UpdateStrike. If reading the
    ''' quote throws, both are set to -1 rather than left stale.
    ''' </summary>
    Private Sub GetBidAndAskFromStrike( _
    ByRef price As FxBPricesInterfaces.IPrices, _
    ByRef bid As Double, _
    ByRef ask As Double)

        If Me.InvokeRequired Then
            If Me.TopLevelControl Is Nothing Then

                'http://social.msdn.microsoft.com/forums/en/vblanguage/thread/bc1ef731-7bbb-43b0-8cef-b17f86d90627
                Me.Invoke(New GetBidAndAskFromStrikeDelegate(AddressOf GetBidAndAskFromStrike), price, bid, ask)
            Else
                Me.TopLevelControl.Invoke(New GetBidAndAskFromStrikeDelegate(AddressOf GetBidAndAskFromStrike), price, bid, ask)
            End If
            Exit Sub
        End If

        Dim dteExpiry As Date = CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.expiryDate
        Dim optionType As FxBPricesInterfaces.fxbOptionType
        Dim optionQuote As FxBPricesInterfaces.IOptionQuote

        If RadioButtonCall.Checked Then
            optionType = FxBPricesInterfaces.fxbOptionType.fxbCall
        Else
            optionType = FxBPricesInterfaces.fxbOptionType.fxbPut
        End If

        Me.mOptionQuoteRow.Initialize(CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor, Main.Main.ptApplication.GetCurrentPrice(price.Symbol), Main.Main.ptApplication.GetServerTime)
        optionQuote = mOptionQuoteRow.GetOptionQuote( _
        optionType, _
        NumericUpDownStrike.Value, _
        False, _
        Nothing)
        Try

            ask = optionQuote.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueAsk)
            bid = optionQuote.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueBid)
        Catch ex As Exception
            ask = -1
            bid = -1

        End Try

    End Sub


#End Region

#Region "validate and save data"

    ''' <summary>
    ''' Rejects the input when no product is selected or the limit is 0 or less. It also rejects a
    ''' buy limit equal to the last ask and a sell limit equal to the last bid. For example, buying
    ''' with a limit of 1.2345 while the ask is 1.2345 fails. On a failure it shows an error,
    ''' focuses the offending control and returns False.
    ''' </summary>
    Private Function ValidateAndSave(ByVal isBuy As Boolean) As Boolean

        If cboProduct.SelectedIndex < 0 Then
            mMsgBox.ErrorMsg("error.value.is.required")
            cboProduct.Focus()
            Return False
        Else
            Dim product As Models.PTListItem(Of String) = CType(cboProduct.Items(cboProduct.SelectedIndex), Models.PTListItem(Of String))
            Dim limitPriceInvalid As Boolean = False

            '> The limit value must be > 0 but different to ask or bid price
            If NumericUpDownLimit.Value <= 0 Then
                limitPriceInvalid = True
            Else
                If isBuy Then
                    If Convert.ToDouble(NumericUpDownLimit.Value) = mLastAsk Then
                        limitPriceInvalid = True
                    End If
                Else
                    If Convert.ToDouble(NumericUpDownLimit.Value) = mLastBid Then
                        limitPriceInvalid = True
                    End If
                End If
            End If
            If limitPriceInvalid Then
                mMsgBox.ErrorMsg("error.invalid.value")
                NumericUpDownLimit.Focus()
                Return False
            End If

            ' Reset clears the alert before every field is rewritten, so nothing from the previous
            ' configuration survives. The expiry is set only for options. Changed is called last,
            ' once the alert is complete.
            With Me.Alert
                .Reset()
                .productShortName = product.value
                .productLongName = product.display
                .isCash = RadioButtonCash.Checked
                .isPut = RadioButtonPut.Checked
                .isBuy = isBuy
                .strike = NumericUpDownStrike.Value
                .price = NumericUpDownLimit.Value
                .askWhenCreated = mLastAsk
                .bidWhenCreated = mLastBid

                If .isOption Then
                    .expiry = CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.expiryDate
                End If
                .Changed()
            End With
            Return True
        End If

    End Function

#End Region

	''' <summary>
	''' Convenience overload that passes no company prices. The cash branch of the main overload
	''' fetches its own.
	''' </summary>
	Private Function GetDisplayedFillPrice( _
	ByVal isAbuy As Boolean, _
	ByRef invalidStrike As Boolean) _
	As Double

		Return GetDisplayedFillPrice(isAbuy, Nothing, invalidStrike)

	End Function

#Region "tickets should implement in OnFormUpdatePriceCore"

	''' <summary>
	''' Give the price corresponding to what is currently displayed in the product ticket
	''' </summary>
	Private Function GetDisplayedFillPrice( _
	ByVal isAbuy As Boolean, _
	ByVal cpyPrices As FxBPricesInterfaces.ICompanyPrices, _
	ByRef invalidStrike As Boolean) _
	As Double

        invalidStrike = False

        Dim bid As Double, ask As Double
        If RadioButtonCash.Checked Then
			cpyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
			If cpyPrices IsNot Nothing Then
				ask = cpyPrices.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueAsk)
				bid = cpyPrices.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueBid)
			End If
        Else
            Dim dteExpiry As Date = CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.expiryDate
            Dim optionType As FxBPricesInterfaces.fxbOptionType
            If RadioButtonPut.Checked Then
                optionType = FxBPricesInterfaces.fxbOptionType.fxbPut
            Else
                optionType = FxBPricesInterfaces.fxbOptionType.fxbCall
            End If
			mOptionQuoteRow.Initialize(CType(cboExpiry.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor, cpyPrices, Main.Main.ptApplication.GetServerTime)

			If Not (mOptionQuoteRow.GetOptionValues(NumericUpDownStrike.Value, ask, bid, optionType, , Nothing)) Then
				invalidStrike = True
			End If
        End If

        Dim retValue As Double
        If isAbuy Then
            retValue = ask
        Else
            retValue = bid
        End If

        'Check du prix a 0.
        If retValue < 0 Then
            retValue = 0
        End If

        Return CType(Utilities.Format.FormatPrice(retValue, cpyPrices.Prices.Symbol, False), Double)

	End Function

	''' <summary>
	''' Limits incoming quote updates to the currently selected product.
	''' </summary>
	Protected Overrides Function HasSymbolForUpdate( _
	ByVal Symbol As FxBPricesInterfaces.ISymbol) _
	As Boolean

		If Symbol.Symbol = mProduct Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Central price handler. It moves to the UI thread, ignores other symbols, and ensures the
	''' expiry list and strike range exist. It then refreshes the last price, bid and ask, applies
	''' the pending one-shot flags, and finally updates the bid/ask labels. Exceptions are routed to
	''' the debug message box, so a bad tick does not reach the user.
	''' </summary>
	Protected Overrides Sub OnFormUpdatePriceCore( _
	ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)

		If Me.InvokeRequired Then
			If Me.TopLevelControl Is Nothing Then
				Me.Invoke(New Application_OnUpdatePriceDelegate(AddressOf OnFormUpdatePriceCore), companyPrice)
			Else
				Me.TopLevelControl.Invoke(New Application_OnUpdatePriceDelegate(AddressOf OnFormUpdatePriceCore), companyPrice)
			End If
			Exit Sub
		End If

		Try
			Dim prices As FxBPricesInterfaces.IPrices = companyPrice.Prices
			If prices.Symbol <> mProduct Then
				Exit Sub
			End If

            '> Update product param (expiry, strike,....)
            If cboExpiry.InvokeRequired Then
                If Me.TopLevelControl Is Nothing Then
                    cboExpiry.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                Else
                    Me.TopLevelControl.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                End If
            Else
                UpdateExpiry()
            End If

            ' Cleared before the call, so the strike range is rebuilt once per request rather than
            ' on every tick.
            If mUpdateStrikeParam Then
                mUpdateStrikeParam = False
                UpdateStrike(prices)
            End If

            '> Update prices
            mLastPrice = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueLast)

            Dim disableBuyAndSell As Boolean = False
            If Not (RadioButtonCash.Checked) Then
                ' Options are priced at the selected strike. If either side is invalid, Buy/Sell
                ' are disabled the next time the buttons are reset.
                GetBidAndAskFromStrike(prices, mLastBid, mLastAsk)
                If Not (Models.BaseQuote.IsBidAskValid(mLastBid)) OrElse Not (Models.BaseQuote.IsBidAskValid(mLastAsk)) Then
                    disableBuyAndSell = True
                End If
            Else
                mLastBid = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueBid)
                mLastAsk = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.PriceValueAsk)
            End If

            ' Button enabling is recomputed only when requested, after a product, mode or expiry
            ' change. Otherwise the user's current state is kept between ticks.
            If mResetBuySellButtons Then

                If RadioButtonCash.Checked Then
                    ButtonBuy.Enabled = True
                Else
                    '> True for option if there is bid/ask > 0  and < 1 E+8
                    ButtonBuy.Enabled = (Not (mOptionQuoteRow.noOfferThisExpiry) AndAlso Not (disableBuyAndSell))
                End If
                ButtonSell.Enabled = ButtonBuy.Enabled
                mResetBuySellButtons = False
            End If

            ' The default limit is the last traded price for cash and the option bid otherwise. It
            ' is pushed into the spinner only while mSetDefaultPrice is armed.
            If RadioButtonCash.Checked Then
                mDefaultValue = mLastPrice
            Else
                mDefaultValue = mLastBid
            End If
            If mSetDefaultPrice Then
                mSetDefaultPrice = False
                UpdateDefaultValue()
            End If

            '> Update prices
            If LabelSell.InvokeRequired Then
                If Me.TopLevelControl Is Nothing Then
                    '> Request to form
                    LabelSell.Invoke(New UpdatePriceDelegate(AddressOf UpdateSellPrice), mLastBid, prices.Symbol)
                Else
                    '> Request to MDI Client
                    Me.TopLevelControl.Invoke(New UpdatePriceDelegate(AddressOf UpdateSellPrice), mLastBid, prices.Symbol)
                End If
            Else
                UpdateSellPrice(mLastBid, prices.Symbol)
            End If

            If LabelBuy.InvokeRequired Then
                If Me.TopLevelControl Is Nothing Then
                    '> Request to form
                    LabelBuy.Invoke(New UpdatePriceDelegate(AddressOf UpdateBuyPrice), mLastAsk, prices.Symbol)
                Else
                    '> Request to MDI Client
                    Me.TopLevelControl.Invoke(New UpdatePriceDelegate(AddressOf UpdateBuyPrice), mLastAsk, prices.Symbol)
                End If
            Else
                UpdateBuyPrice(mLastAsk, prices.Symbol)
            End If

        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex)
        End Try


    End Sub

    ''' <summary>
    ''' In cash mode the price is always formatted. For options an invalid bid or ask is replaced by
    ''' the localized "no bid" or "no offer" text.
    ''' </summary>
    Private Sub UpdateSellPrice(ByVal bid As Double, ByVal symbol As String)
        If RadioButtonCash.Checked OrElse Models.BaseQuote.IsBidAskValid(bid) Then
            LabelSell.Text = Utilities.Format.FormatPrice(bid, symbol, False)
        Else
            LabelSell.Text = mStrings.GetValue("lbl.no.bid")
        End If
    End Sub

    Private Sub UpdateBuyPrice(ByVal ask As Double, ByVal symbol As String)
        If RadioButtonCash.Checked OrElse Models.BaseQuote.IsBidAskValid(ask) Then
            LabelBuy.Text = Utilities.Format.FormatPrice(ask, symbol, False)
        Else
            LabelBuy.Text = mStrings.GetValue("lbl.no.offer")
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Switching product clears the expiries and widens the strike range to 0..mMAX_VALUE with a
    ''' step of 1 until the new product's range is known. With no selection, mProduct is emptied and
    ''' the method exits; the Finally block still notifies the workspace and restores the cursor.
    ''' </summary>
    Private Sub cboProduct_SelectedIndexChanged( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles cboProduct.SelectedIndexChanged

		Try
            Me.Cursor = Cursors.WaitCursor

			cboExpiry.ClearControl()
			NumericUpDownStrike.Increment = 1
            NumericUpDownStrike.Maximum = mMAX_VALUE
            NumericUpDownStrike.Minimum = 0
            Me.SetWindowTitle()

            '> Init product value and prices
			If cboProduct.SelectedIndex < 0 Then
                mProduct = ""
				Exit Sub
			End If
            ' Buy/Sell stay disabled until the pushed quote, or a later tick, recomputes them
            ' through mResetBuySellButtons.
            ButtonBuy.Enabled = False
            ButtonSell.Enabled = False
            mResetBuySellButtons = True
            ButtonBuy.Text = mBuyAt
            ButtonSell.Text = mSellAt

            mSetDefaultPrice = True
            mLastPrice = 0
            mProduct = CType(cboProduct.SelectedItem, Models.PTListItem(Of String)).value
            Dim price As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
            ' Runs before the quote is pushed, so the expiry list can be rebound for the new
            ' product.
            UpdateExpiry()
            If price IsNot Nothing Then

				OnFormUpdatePrice(price)
            End If

            If RadioButtonCash.Checked Then
                '> Nothing to do
            Else
                ' Options request another strike rebuild for the following update, now that
                ' mProduct and the expiries are set.
                mUpdateStrikeParam = True
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.NotifyWorkspaceChanged()

            Me.Cursor = Cursors.Default
        End Try

	End Sub


	Private Sub PTFormAlert_KeyDown( _
	ByVal sender As Object, _
	ByVal e As System.Windows.Forms.KeyEventArgs) _
	Handles Me.KeyDown

		Select Case e.KeyCode
			Case Keys.Enter
		End Select
	End Sub

    ''' <summary>
    ''' Re-applies the captions and rebinds the expiry list at its previous index, so the item texts
    ''' are rebuilt without losing the user's choice. The numeric spinners are then refreshed before
    ''' the base class updates its own parts.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()


        SetLanguage()

        Dim currentSelValues As ArrayList = New ArrayList
        Dim currentExpiryIx As Integer = Me.cboExpiry.SelectedIndex
		Me.cboExpiry.ClearControl()
		Me.BindExpiryDropDown(currentExpiryIx)

		RefreshNumericDropDown(NumericUpDownStrike)
		RefreshNumericDropDown(NumericUpDownLimit)

		MyBase.UpdateLanguage()
	End Sub

    ''' <summary>
    ''' Loads the product's expiries into the combo box with the given index selected. It leaves the
    ''' control unchanged when the application returns no list.
    ''' </summary>
    Private Sub BindExpiryDropDown(ByVal selExpiryIx As Integer)

		'> Reload the combox list
        Dim expiryList As List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay)) = Main.Main.ptApplication.ExpiryList(mProduct)
        If expiryList IsNot Nothing Then
            Models.PTListItem(Of Models.Application.ExpiryDisplay).SetControl(Me.cboExpiry, expiryList, selExpiryIx)
        End If
    End Sub

	'>Check si la valeur par défaut doit être dans le range (min, max) ?
	Private Sub UpdateDefaultValue()


        ' Keeps the limit at or above the spinner's minimum. For example, with a minimum of 0.01
        ' and no price yet (default 0), the limit becomes 0.01.
        If mDefaultValue >= NumericUpDownLimit.Minimum Then
            NumericUpDownLimit.Value = mDefaultValue
        Else
            NumericUpDownLimit.Value = NumericUpDownLimit.Minimum
        End If

		' Cash mode takes the limit precision from the symbol. Option mode keeps the precision set
		' by UpdateStrike.
		If RadioButtonCash.Checked Then
			SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(mProduct))
		End If


    End Sub

    ''' <summary>
    ''' Keeps the Buy/Sell captions showing the committed limit, formatted for the selected product.
    ''' </summary>
    Private Sub NumericUpDownLimit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownLimit.ValueChanged

        Try

            ButtonSell.Text = mSellAt + "  " + Utilities.Format.FormatPrice(NumericUpDownLimit.Value, Me.mProduct, False)
            ButtonBuy.Text = mBuyAt + "  " + Utilities.Format.FormatPrice(NumericUpDownLimit.Value, Me.mProduct, False)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A new expiry changes the option quotes, so the buttons are re-evaluated and the current
    ''' quote is pushed at once.
    ''' </summary>
    Private Sub cboExpiry_SelectedIndexChanged( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles cboExpiry.SelectedIndexChanged

		Try
            mResetBuySellButtons = True
            Dim price As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
            If price IsNot Nothing Then
                OnFormUpdatePrice(price)
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Text rather than Value, so the captions follow the digits as they are typed, before
    ''' the spinner commits Value.
    ''' </summary>
    Private Sub NumericUpDownLimit_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownLimit.KeyUp
        Dim dLastPrice As Double, sLastPrice As String
        dLastPrice = Utilities.Conversion.StrToDouble(NumericUpDownLimit.Text)
        sLastPrice = "  " + Utilities.Format.FormatPrice(dLastPrice, Me.mProduct, False)
        ButtonSell.Text = mSellAt + sLastPrice
        ButtonBuy.Text = mBuyAt + sLastPrice
    End Sub

    ''' <summary>
    ''' Each time the form is shown, it pulls a fresh quote and focuses the button matching the
    ''' alert's stored direction.
    ''' </summary>
    Private Sub PTFormAlert_VisibleChanged( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles Me.VisibleChanged

        If Me.Visible Then
            If mProduct <> "" Then
                Dim price As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(mProduct)
                If price IsNot Nothing Then
                    OnFormUpdatePrice(price)
                End If
            End If
            If Me.Alert.isBuy Then
                Me.ButtonBuy.Focus()
            Else
                Me.ButtonSell.Focus()
            End If
        End If

    End Sub


#Region "delegate"

	Private Delegate Sub UpdateExpiryDelegate()
    ''' <summary>
    ''' The ByRef signatures mirror UpdateStrike and GetBidAndAskFromStrike, so those methods can
    ''' re-invoke themselves on the UI thread.
    ''' </summary>
    Private Delegate Sub UpdateStrikeDelegate(ByRef price As FxBPricesInterfaces.IPrices)
    Private Delegate Sub GetBidAndAskFromStrikeDelegate(ByRef price As FxBPricesInterfaces.IPrices, ByRef bid As Double, ByRef ask As Double)
    Private Delegate Sub UpdatePriceDelegate(ByVal price As Double, ByVal symbol As String)
    Private Delegate Sub Application_OnUpdatePriceDelegate(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)

#End Region

End Class
End Namespace
