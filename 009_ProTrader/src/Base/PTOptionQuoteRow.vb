Imports BridgeTraderInterfaces
Imports FxBPrices
Imports FxBPricesInterfaces

Namespace Base

    ''' <summary>
    ''' The option quotes of a symbol's company prices for one tenor: the expiry and strike step of
    ''' the tenor's pricing settings, a call or put quote (001's COptionQuote) at any strike, and
    ''' the strikes that may be traded. These are the 60 strikes that the order ticket accepts,
    ''' steps around the spot bid: 19 below to 40 above it for calls, 39 below to 20 above for
    ''' puts; firstRow and lastRow are the first and last of them in a range.
    ''' </summary>
    Public Class PTOptionQuoteRow

        Private Const StrikesBelowCall As Integer = 19
        Private Const StrikesBelowPut As Integer = 39
        Private Const NumberOfStrikes As Integer = 60

        Private ReadOnly mApplication As PTApplication
        Private mPrices As ICompanyPrices
        Private mExpiry As Date
        Private mServerTime As Date

        Public strikeIncrement As Double
        Public firstRow As Integer
        Public lastRow As Integer

        Public Sub New(ByVal application As PTApplication)
            mApplication = application
        End Sub

        ''' <summary>
        ''' Takes the tenor's pricing settings; tenor is a tenor ("30D") or an expiry date. No
        ''' settings leave no expiry, so no option is supported.
        ''' </summary>
        Public Sub Initialize(ByVal tenor As String, ByVal companyPrices As ICompanyPrices, ByVal serverTime As Date)
            mPrices = companyPrices
            mServerTime = serverTime
            mExpiry = Date.MinValue
            strikeIncrement = 0
            Dim settings As IPricesSettings = Nothing
            If companyPrices IsNot Nothing AndAlso companyPrices.Settings IsNot Nothing AndAlso Not String.IsNullOrEmpty(tenor) Then
                settings = If(IsDate(tenor), companyPrices.Settings.PricesSettings(CDate(tenor)), companyPrices.Settings.PricesSettings(tenor, serverTime))
            End If
            If settings IsNot Nothing Then
                mExpiry = settings.ExpirationDate
                strikeIncrement = settings.SettingsData(SettingValueTypes.strikeStep)
            End If
            firstRow = 0
            lastRow = NumberOfStrikes - 1
        End Sub

        ''' <summary>The quote of the tenor's option at the strike; now, or at requestedDate when historical.</summary>
        Public Function GetOptionQuote(ByVal optionType As fxbOptionType, ByVal strike As Double, ByVal historical As Boolean, ByVal requestedDate As Date,
                                       Optional ByVal strategy As OptionStrategies = OptionStrategies.Vanilla, Optional ByVal barrier As Double? = Nothing) As IOptionQuote
            Return Quote(optionType, strike, historical, requestedDate, mExpiry, strategy, barrier)
        End Function

        Private Function Quote(ByVal optionType As fxbOptionType, ByVal strike As Double, ByVal historical As Boolean, ByVal requestedDate As Date, ByVal expiry As Date,
                               ByVal strategy As OptionStrategies, ByVal barrier As Double?) As IOptionQuote
            Dim valueDate As Date? = Nothing
            If historical AndAlso requestedDate <> Date.MinValue Then valueDate = requestedDate
            Dim result As COptionQuote
            If strategy = OptionStrategies.KnockOut Then
                result = New COptionQuoteKnockout(mPrices, valueDate, barrier.GetValueOrDefault())
            Else
                result = New COptionQuote(mPrices, valueDate)
            End If
            result.OptionType = optionType
            result.StrikePrice = strike
            result.ExpirationDate = expiry
            Return result
        End Function

        ''' <summary>
        ''' The ask and bid at the strike: of the tenor's option, or of the position's own (its
        ''' expiry, and its knock-out barrier). False when the strike is not one that may be traded
        ''' or the quote has no offer; ask and bid are then -1 where the quote gives none.
        ''' </summary>
        Public Function GetOptionValues(ByVal strike As Double, ByRef ask As Double, ByRef bid As Double, ByVal optionType As fxbOptionType,
                                        Optional ByVal position As IBTOpenPosition = Nothing, Optional ByVal historical As Boolean = False,
                                        Optional ByVal requestedDate As Date = Nothing) As Boolean
            Dim expiry As Date = mExpiry
            Dim strategy As OptionStrategies = OptionStrategies.Vanilla
            Dim barrier As Double? = Nothing
            If position IsNot Nothing Then
                expiry = position.ExpirationDate
                Dim row As CBTPosition = TryCast(position, CBTPosition)
                If row IsNot Nothing Then
                    strategy = row.Strategy
                    barrier = row.Barrier
                End If
            End If
            Dim q As IOptionQuote = Quote(optionType, strike, historical, requestedDate, expiry, strategy, barrier)
            If HasNoOffer(q) Then
                ask = -1
                bid = -1
                Return False
            End If
            ask = q.PriceData(PriceValueTypes.Ask)
            bid = q.PriceData(PriceValueTypes.Bid)
            Return position IsNot Nothing OrElse Strikes(optionType).Any(Function(s) Math.Abs(s - strike) < strikeIncrement / 2)
        End Function

        Private Shared Function HasNoOffer(ByVal q As IOptionQuote) As Boolean
            Dim status As PriceDataStatus = q.Status()
            Return status = PriceDataStatus.NoOffer OrElse status = PriceDataStatus.NoRate
        End Function

        ''' <summary>True when the at-the-money call of the tenor has no offer, or the tenor has no options.</summary>
        Public ReadOnly Property noOfferThisExpiry As Boolean
            Get
                If mExpiry = Date.MinValue OrElse strikeIncrement <= 0 Then Return True
                Return HasNoOffer(GetOptionQuote(fxbOptionType.Call_, AtTheMoneyStrike(), False, Date.MinValue))
            End Get
        End Property

        ''' <summary>True when the tenor's options are priced: settings with a strike step, an expiry to come and an offer.</summary>
        Public ReadOnly Property IsOptionSupported As Boolean
            Get
                Return mExpiry > mServerTime AndAlso Not noOfferThisExpiry
            End Get
        End Property

        Private Function AtTheMoneyStrike() As Double
            Return Math.Round(mPrices.Prices.PriceData(PriceValueTypes.Bid) / strikeIncrement) * strikeIncrement
        End Function

        ''' <summary>The strikes that may be traded, lowest first; none without a strike step.</summary>
        Private Function Strikes(ByVal optionType As fxbOptionType) As List(Of Double)
            Dim result As New List(Of Double)
            If strikeIncrement <= 0 OrElse mPrices Is Nothing Then Return result
            Dim below As Integer = If(optionType = fxbOptionType.Put, StrikesBelowPut, StrikesBelowCall)
            Dim atm As Double = AtTheMoneyStrike()
            For i As Integer = -below To NumberOfStrikes - below - 1
                result.Add(Math.Round(atm + i * strikeIncrement, 10))
            Next
            Return result
        End Function

        ''' <summary>The quotes of the strikes that may be traded, from firstRow to lastRow (items 1 to Count).</summary>
        Public Function newUpdatedOptionQuoteRange(ByVal optionType As fxbOptionType, ByVal historical As Boolean, ByVal requestedDate As Date) As IOptionQuoteRange
            Dim range As New QuoteRange With {.atTheMoney = If(optionType = fxbOptionType.Put, StrikesBelowPut, StrikesBelowCall) + 1}
            For Each strike As Double In Strikes(optionType)
                range.quotes.Add(GetOptionQuote(optionType, strike, historical, requestedDate))
            Next
            Return range
        End Function

        Private Class QuoteRange
            Implements IOptionQuoteRange

            Public ReadOnly quotes As New List(Of IOptionQuote)
            Public atTheMoney As Integer

            Public Function Count() As Integer Implements IOptionQuoteRange.Count
                Return quotes.Count
            End Function

            ''' <summary>Strikes at 1 to Count; 0 gives the first as well, for what all share (symbol, expiry).</summary>
            Default Public ReadOnly Property Item(ByVal index As Integer) As IOptionQuote Implements IOptionQuoteRange.Item
                Get
                    Return quotes(Math.Max(index, 1) - 1)
                End Get
            End Property

            Public ReadOnly Property AtTheMoneyIndex As Integer Implements IOptionQuoteRange.AtTheMoneyIndex
                Get
                    Return atTheMoney
                End Get
            End Property
        End Class

    End Class

End Namespace
