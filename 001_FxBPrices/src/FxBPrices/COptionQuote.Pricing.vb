Imports System.Xml
Imports FxBPricesExport
Imports FxBPricesInterfaces

Namespace FxBPrices
    Partial Public Class COptionQuote
        Implements IDisposable, IOptionQuote

        ''' <summary>The volatility of a smile that gives no usable value (its status is Failed).</summary>
        Private Const InvalidVolatility As Double = -1
        ''' <summary>
        ''' Calendar days up to which an expiry between a usable and an out-of-range settings point
        ''' still counts as usable (see InterpolateVolatility).
        ''' </summary>
        Public AllowOneOfOutRangeMaxDTE As Integer = 0
        Private mCalculateAllPriceTypes As Boolean = True

#Region "Nested types"

        ''' <summary>What identifies the option to its company prices: its expiry.</summary>
        Public Class OptionContext2
            Public ExpiryDate As Date?
            ''' <summary>A settings entry that defines the option (its expiry and cut), if any.</summary>
            Public ModelSettings As IPricesSettings

            Public Sub SetExpiryDate(value As Date)
                ExpiryDate = value
                ModelSettings = Nothing
            End Sub
        End Class

        ''' <summary>A volatility from one settings point, with the strike and forward it was taken at.</summary>
        Public Class volStatusCache
            Public ReadOnly Raw As Double
            Public ReadOnly Trader As Double
            Public ReadOnly Status As genericStatus
            Public ReadOnly StrikeUsed As Double
            Public ReadOnly ForwardUsed As Double

            Private Sub New(raw As Double, trader As Double, status As genericStatus, strikeUsed As Double, forwardUsed As Double)
                Me.Raw = raw
                Me.Trader = trader
                Me.Status = status
                Me.StrikeUsed = strikeUsed
                Me.ForwardUsed = forwardUsed
            End Sub

            Public Shared Function CreateCache(raw As Double, trader As Double, status As genericStatus, strikeUsed As Double, forwardUsed As Double) As volStatusCache
                Return New volStatusCache(raw, trader, status, strikeUsed, forwardUsed)
            End Function
        End Class

        ''' <summary>The volatility an option is priced with, and the points it was interpolated from.</summary>
        Public Class volCache
            Public ReadOnly Raw As Double
            Public ReadOnly Trader As Double
            Public ReadOnly Status As genericStatus
            Public ReadOnly LongCache As volStatusCache
            Public ReadOnly ShortCache As volStatusCache

            Private Sub New(value As volStatusCache, longCache As volStatusCache, shortCache As volStatusCache)
                Raw = value.Raw
                Trader = value.Trader
                Status = value.Status
                Me.LongCache = longCache
                Me.ShortCache = shortCache
            End Sub

            Public Shared Function CreateCache(value As volStatusCache, Optional longCache As volStatusCache = Nothing, Optional shortCache As volStatusCache = Nothing) As volCache
                Return New volCache(value, longCache, shortCache)
            End Function
        End Class

        ''' <summary>
        ''' One price of the option: as computed (Raw), widened to the minimum spread (Core) and
        ''' with the trader's increments (Trader); Exception tells why it may not be used.
        ''' </summary>
        Public Class priceDataLevels
            Public ReadOnly Raw As Double
            Public ReadOnly Core As Double
            Public ReadOnly Trader As Double
            Public ReadOnly Exception As System.Exception

            Private Sub New(prices As CPrices.spotPriceCacheBase, trader As Double, ex As System.Exception)
                Raw = prices.Raw
                Core = prices.Adjusted
                Me.Trader = trader
                Exception = ex
            End Sub

            Public Shared Function Create(prices As CPrices.spotPriceCacheBase, trader As Double, ex As System.Exception) As priceDataLevels
                Return New priceDataLevels(prices, trader, ex)
            End Function
        End Class

        ''' <summary>The inputs and the premium of the option as one settings feed prices it.</summary>
        Public Class accountOptionDataCache
            Public interestRates As InterestRates
            ''' <summary>The spot bid and ask the option was priced from.</summary>
            Public ReadOnly underlying As New Dictionary(Of PriceValueTypes, Double)
            Public underlyingRate As Double
            Public volatility As volCache
            Public Strike As Double
            Public ForwardRate As Double
            Public ForwardIntrinsicValue As Double
            Public SpotIntrinsicValue As Double
            Public DateOfOption As Date
            Public settingsDate As Date
            ''' <summary>The days to expiry the premium is computed with.</summary>
            Public dte_calculate_value As Double
            Public daysToExpire As CFXCalendar.dteDayCache
            ''' <summary>The days to expiry used to interpolate between settings points.</summary>
            Public NTD_synthetic As Double
            Public feedInfoUsed As OptionFeedInfo
            Public Premium As Double
            ''' <summary>Why this feed's price does not trade (its settings too old); empty when it does.</summary>
            Public StatusText As String = ""
            Public ReadOnly CreatedUtc As Date = Date.UtcNow

            ''' <summary>The premium as a price level.</summary>
            Public ReadOnly Property value As priceDataLevels
                Get
                    Return priceDataLevels.Create(New CPrices.spotPriceCacheBase(Premium, Premium, Premium), Premium, Nothing)
                End Get
            End Property

            ''' <summary>True once older than the timeout or than the last reset of the quote's caches.</summary>
            Public Function NeedsRecalculation(timeoutMilliseconds As Integer, quote As COptionQuote) As Boolean
                If Date.UtcNow > CreatedUtc.AddMilliseconds(timeoutMilliseconds) Then Return True
                Return quote.CompanyPricesRef IsNot Nothing AndAlso quote.CompanyPricesRef.AccountCacheResetDate > CreatedUtc
            End Function

            Public Function exportAuditXMLNode(document As XmlDocument, index As Integer) As XmlNode
                Dim node As XmlNode = modSharedFunctions.CreateXMLNode(document, "Depth")
                For Each item As KeyValuePair(Of String, Object) In New Dictionary(Of String, Object) From {
                        {"Index", index}, {"Feed", feedInfoUsed.Name}, {"Premium", Premium}, {"Strike", Strike},
                        {"Underlying", underlyingRate}, {"Forward", ForwardRate}, {"Volatility", volatility.Trader},
                        {"VolatilityStatus", volatility.Status}, {"Domestic", interestRates.Domestic},
                        {"Foreign", interestRates.Foreign}, {"Days", dte_calculate_value}, {"SettingsDate", settingsDate}}
                    modSharedFunctions.SetXmlAttribute(node, item.Key, item.Value)
                Next
                Return node
            End Function
        End Class

        ''' <summary>The prices of one price type, one per settings feed, best first.</summary>
        Public Class accountOptionDataCacheList
            Inherits List(Of accountOptionDataCache)
        End Class

        ''' <summary>Prices of an option shared by the accounts of a site.</summary>
        Public Class siteOptionDataCache
            Inherits Dictionary(Of PriceValueTypes, priceDataLevels)
        End Class

        ''' <summary>The legs of a quote by leg number.</summary>
        Public Class LegMap
            Inherits Dictionary(Of Integer, OptionLeg)
            Public LastUpdatedUtc As Date = Date.UtcNow
        End Class

        ''' <summary>The settings points (one or two expiries) an option's expiry lies on or between.</summary>
        Public Class OptionLeg
            Public ReadOnly Points As New List(Of OptionPoint)
        End Class

        Public Class OptionPoint
            Public DayCache As CFXCalendar.dteDayCache
            Public Settings As IPricesSettings
        End Class

        ''' <summary>Orders prices by their premium rounded to the given decimals, lowest first.</summary>
        Public Class DecimalsComparer
            Implements IComparer(Of accountOptionDataCache)

            Private ReadOnly _decimals As Integer

            Public Sub New(decimals As Integer)
                _decimals = decimals
            End Sub

            Public Function Compare(x As accountOptionDataCache, y As accountOptionDataCache) As Integer Implements IComparer(Of accountOptionDataCache).Compare
                Return modSharedFunctions.RoundPrice(x.Premium, _decimals).CompareTo(modSharedFunctions.RoundPrice(y.Premium, _decimals))
            End Function
        End Class

#End Region

        ''' <summary>
        ''' When False, a refresh prices only the group of the price type asked for (bid and ask,
        ''' or mid with the two feeds the greeks use).
        ''' </summary>
        Public Property CalculateAllPriceTypes As Boolean Implements IOptionQuote.CalculateAllPriceTypes
            Get
                Return mCalculateAllPriceTypes
            End Get
            Set(value As Boolean)
                mCalculateAllPriceTypes = value
            End Set
        End Property

        Public Function SymbolObject() As ISymbol
            If _companyPrices Is Nothing Then Return Nothing
            Return _companyPrices.Symbol
        End Function

        Public Function GetCurrentSymbol() As CSymbol
            Return TryCast(SymbolObject(), CSymbol)
        End Function

        Public ReadOnly Property Symbol As String Implements IOptionQuote.Symbol
            Get
                Return SymbolObject().Symbol
            End Get
        End Property

        Public ReadOnly Property SymbolLongName As String Implements IOptionQuote.SymbolLongName
            Get
                Return SymbolObject().SymbolLongName
            End Get
        End Property

        ''' <summary>The currency a call buys.</summary>
        Private Function CallProduct() As String
            Return SymbolObject().CCY1
        End Function

        ''' <summary>The currency a put buys.</summary>
        Private Function PutProduct() As String
            Return SymbolObject().CCY2
        End Function

        ''' <summary>The currency of the symbol's leg (1 or 2), with the symbol's long name when longText.</summary>
        Private Function GetProductText(leg As Integer, longText As Boolean) As String
            Dim s As ISymbol = SymbolObject()
            Dim text As String = If(leg = 1, s.CCY1, s.CCY2)
            Return If(longText, text & " " & s.SymbolLongName, text)
        End Function

        ''' <summary>
        ''' The day's figures of the quote: the spread and the middle of bid and ask. A quote has no
        ''' previous close, so change and range are 0.
        ''' </summary>
        Public Function CalcData(calcType As CalcValueTypes) As Double Implements IOptionQuote.CalcData
            Select Case calcType
                Case CalcValueTypes.spread
                    Return PriceData(PriceValueTypes.Ask) - PriceData(PriceValueTypes.Bid)
                Case CalcValueTypes.high_low_mid
                    Return (PriceData(PriceValueTypes.Ask) + PriceData(PriceValueTypes.Bid)) / 2
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' From the mid price: the volatility used, its skew against the settings' at-the-money
        ''' volatility, or the probability of expiring in the money.
        ''' </summary>
        Public Function OptionCalcData(calcType As OptionCalcValueTypes) As Double Implements IOptionQuote.OptionCalcData
            If Not HasAccountData(PriceValueTypes.Mid) Then GetPriceWithOptions(PriceValueTypes.Mid, False, True)
            Dim data As accountOptionDataCache = GetCachedOptionData(PriceValueTypes.Mid)
            If data Is Nothing Then Return 0
            Select Case calcType
                Case OptionCalcValueTypes.percentProbability
                    Return ComputeOptionGreek(internalOptionType, data.dte_calculate_value, data.daysToExpire.daysInYear, data.interestRates, data.underlyingRate, data.volatility.Trader, data.Strike)
                Case OptionCalcValueTypes.skew
                    Dim settings As IPricesSettings = lookupModel0Cache
                    If settings Is Nothing Then Return 0
                    Return data.volatility.Trader - settings.SettingsData(SettingValueTypes.AtmVolatility)
                Case Else
                    Return data.volatility.Trader
            End Select
        End Function

        ''' <summary>
        ''' Valid, or why the price may not be used: bad for an error or an unusable volatility,
        ''' NoRate when there is no underlying price.
        ''' </summary>
        Public Function Status(Optional priceType As PriceValueTypes = PriceValueTypes.NoPriceValueType) As PriceDataStatus Implements IOptionQuote.Status
            If priceType = PriceValueTypes.NoPriceValueType Then priceType = PriceValueTypes.Mid
            If _companyPrices Is Nothing Then Return PriceDataStatus.NoRate
            If Not HasAccountData(priceType) Then RefreshPrices(priceType, CacheTimeout_ms)
            If PriceException(priceType) IsNot Nothing Then Return PriceDataStatus.bad
            Dim data As accountOptionDataCache = GetCachedOptionData(priceType)
            If data Is Nothing OrElse data.underlyingRate <= 0 Then Return PriceDataStatus.NoRate
            If data.volatility.Status <> genericStatus.Success Then Return PriceDataStatus.bad
            Return PriceDataStatus.Valid
        End Function

#Region "Pricing"

        ''' <summary>
        ''' Prices the option anew, for the group of priceType or for all price types (see
        ''' CalculateAllPriceTypes). Each settings feed with a model prices it from the company's
        ''' spot (or OverrideUnderlyingValue), the rates the company's settings give for the days to
        ''' the settings points (or the rate overrides), the forward, and the smile volatility
        ''' interpolated between the settings points around the expiry (or OverrideVolatility). Bid
        ''' and ask are the best feed's premiums from the spot side that makes them lower and higher,
        ''' widened to the minimum spread and moved by the account's increments; Mid is the premium
        ''' from the mid spot.
        ''' </summary>
        Private Sub RefreshPrices(ByVal priceType As PriceValueTypes, ByVal timeoutMilliseconds As Integer)
            If _companyPrices Is Nothing Then Return
            Dim midGroup As Boolean = priceType = PriceValueTypes.Mid OrElse priceType = PriceValueTypes.FeedUsed OrElse priceType = PriceValueTypes.SecondFeed
            Dim spotTypes As New List(Of PriceValueTypes)
            If CalculateAllPriceTypes OrElse Not midGroup Then spotTypes.AddRange({PriceValueTypes.Bid, PriceValueTypes.Ask})
            If CalculateAllPriceTypes OrElse midGroup Then spotTypes.Add(PriceValueTypes.Mid)

            Dim feeds As List(Of Integer) = UseSettingsFeeds
            If feeds.Count = 0 AndAlso HasRequiredOverrides() Then feeds = New List(Of Integer) From {0}
            Dim lists As New Dictionary(Of PriceValueTypes, accountOptionDataCacheList)
            Dim errors As New Dictionary(Of PriceValueTypes, Exception)
            For Each spotType As PriceValueTypes In spotTypes
                Dim list As New accountOptionDataCacheList
                Dim lastError As Exception = Nothing
                For Each feedId As Integer In feeds
                    Try
                        Dim feed As OptionFeedInfo = If(CompanyPricesStore Is Nothing, New OptionFeedInfo(feedId), CompanyPricesStore.SettingsFeeds(feedId))
                        If Not IsFeedStale(feed) Then list.Add(PriceFeed(feed, spotType))
                    Catch ex As Exception
                        lastError = ex
                    End Try
                Next
                list = SortOptionData(spotType, list)
                lists(spotType) = list
                If list.Count = 0 Then
                    errors(spotType) = If(lastError, New Exception("No settings feed prices this option"))
                ElseIf (list(0).DateOfOption - list(0).settingsDate).TotalMilliseconds > MaxTradeableSettingsAgeMilliseconds Then
                    errors(spotType) = New Exception("The settings are older than the tradeable age")
                    list(0).StatusText = errors(spotType).Message
                End If
            Next

            Dim results As New Dictionary(Of PriceValueTypes, priceDataLevels)
            Dim accountData As New Dictionary(Of PriceValueTypes, accountOptionDataCacheList)
            If lists.ContainsKey(PriceValueTypes.Bid) Then
                Dim sides As New Dictionary(Of PriceValueTypes, Double)
                Dim sideErrors As New Dictionary(Of PriceValueTypes, Exception)
                AddSide(sides, sideErrors, PriceValueTypes.longPointsBid, lists(PriceValueTypes.Bid), errors, PriceValueTypes.Bid)
                AddSide(sides, sideErrors, PriceValueTypes.longPointsOffer, lists(PriceValueTypes.Ask), errors, PriceValueTypes.Ask)
                Dim settings As IPricesSettings = Nothing
                Try
                    settings = lookupModel0Cache
                Catch ex As Exception
                End Try
                Dim built As Dictionary(Of PriceValueTypes, priceDataLevels) = BuildPriceLevels(sides, sideErrors, GetPriceIncrement(PriceValueTypes.Bid), GetPriceIncrement(PriceValueTypes.OptionAsk), If(settings Is Nothing, 0, GetMinSpread(settings)))
                results(PriceValueTypes.Bid) = built(PriceValueTypes.longPointsBid)
                results(PriceValueTypes.Ask) = built(PriceValueTypes.longPointsOffer)
                results(PriceValueTypes.OptionAsk) = built(PriceValueTypes.longPointsOffer)
                accountData(PriceValueTypes.Bid) = lists(PriceValueTypes.Bid)
                accountData(PriceValueTypes.Ask) = lists(PriceValueTypes.Ask)
                accountData(PriceValueTypes.OptionAsk) = lists(PriceValueTypes.Ask)
            End If
            If lists.ContainsKey(PriceValueTypes.Mid) Then
                Dim mids As accountOptionDataCacheList = lists(PriceValueTypes.Mid)
                Dim midError As Exception = Nothing
                errors.TryGetValue(PriceValueTypes.Mid, midError)
                accountData(PriceValueTypes.Mid) = mids
                results(PriceValueTypes.Mid) = TheoreticalLevel(mids, 0, midError)
                If mids.Count > 0 Then
                    accountData(PriceValueTypes.FeedUsed) = New accountOptionDataCacheList From {mids(0)}
                    accountData(PriceValueTypes.SecondFeed) = New accountOptionDataCacheList From {mids(Math.Min(1, mids.Count - 1))}
                End If
                results(PriceValueTypes.FeedUsed) = TheoreticalLevel(mids, 0, midError)
                results(PriceValueTypes.SecondFeed) = TheoreticalLevel(mids, 1, midError)
            End If

            With getSortedPriceDepth
                SyncLock .SyncRoot
                    For Each level As KeyValuePair(Of PriceValueTypes, priceDataLevels) In results
                        .PriceLevelsByType(level.Key) = level.Value
                        Dim list As accountOptionDataCacheList = Nothing
                        If accountData.TryGetValue(level.Key, list) Then .AccountDataByType(level.Key) = list Else .AccountDataByType.Remove(level.Key)
                    Next
                End SyncLock
            End With
        End Sub

        Private Shared Sub AddSide(sides As Dictionary(Of PriceValueTypes, Double), sideErrors As Dictionary(Of PriceValueTypes, Exception), key As PriceValueTypes, list As accountOptionDataCacheList, errors As Dictionary(Of PriceValueTypes, Exception), spotType As PriceValueTypes)
            sides(key) = If(list.Count > 0, list(0).Premium, 0)
            Dim ex As Exception = Nothing
            If errors.TryGetValue(spotType, ex) Then sideErrors(key) = ex
        End Sub

        ''' <summary>The premium of the list's entry at index (or its last), with no spread or increment.</summary>
        Private Shared Function TheoreticalLevel(list As accountOptionDataCacheList, index As Integer, ex As Exception) As priceDataLevels
            Dim premium As Double = If(list.Count = 0, 0, list(Math.Min(index, list.Count - 1)).Premium)
            Return priceDataLevels.Create(New CPrices.spotPriceCacheBase(premium, premium, premium), premium, ex)
        End Function

        ''' <summary>The option as one settings feed prices it for spotType (Bid, Ask or Mid).</summary>
        Private Function PriceFeed(ByVal feed As OptionFeedInfo, ByVal spotType As PriceValueTypes) As accountOptionDataCache
            Dim model As ICompanySettings = Nothing
            If feed.BaseID >= 0 Then model = _companyPrices.SettingsModels(feed(spotType))
            Dim calendar As CFXCalendar = CType(_companyPrices.Calendar, CFXCalendar)
            Dim sym As ISymbol = SymbolObject()
            Dim data As New accountOptionDataCache
            data.DateOfOption = GetEffectiveDateOfOption(False)
            Dim expiry As Date = ExpirationDate
            data.daysToExpire = calendar(data.DateOfOption, expiry, sym.CCY1, sym.CCY2)
            data.dte_calculate_value = feed.ResolveCalendarFraction(data.daysToExpire, calendar.CalendarDaysFractional(data.DateOfOption, expiry, sym.CCY1, sym.CCY2))
            data.NTD_synthetic = data.dte_calculate_value
            data.feedInfoUsed = feed
            Dim leg As OptionLeg = BuildLeg(model, expiry, data.DateOfOption, calendar, sym)
            Dim near As OptionPoint = If(leg.Points.Count > 0, leg.Points(0), Nothing)
            Dim far As OptionPoint = If(leg.Points.Count > 1, leg.Points(1), Nothing)
            data.settingsDate = If(near Is Nothing, data.DateOfOption, near.Settings.EntryDate)

            Dim overrideSpot As Object = OverrideUnderlyingValue
            ' The company's prices are read once: each read copies them, or asks the pricing server.
            Dim spot As IPrices = If(overrideSpot Is Nothing, _companyPrices.Prices, Nothing)
            For Each side As PriceValueTypes In {PriceValueTypes.Bid, PriceValueTypes.Ask}
                data.underlying(side) = If(overrideSpot Is Nothing, spot.PriceData(side), CDbl(overrideSpot))
            Next
            ' A put's bid is priced from the spot ask and its ask from the spot bid.
            Dim spotSide As PriceValueTypes = spotType
            If internalOptionType <> fxbOptionType.Call_ AndAlso spotType <> PriceValueTypes.Mid Then spotSide = If(spotType = PriceValueTypes.Bid, PriceValueTypes.Ask, PriceValueTypes.Bid)
            data.underlyingRate = If(overrideSpot Is Nothing, spot.PriceData(spotSide), CDbl(overrideSpot))

            Dim rates As InterestRates = PointRates(leg, data.daysToExpire)
            If OverrideDomesticInterest.HasValue OrElse OverrideForeignInterest.HasValue Then
                rates = New InterestRates(New IRValues(OverrideDomesticInterest.GetValueOrDefault(rates.Domestic), OverrideForeignInterest.GetValueOrDefault(rates.Foreign)))
            End If
            data.interestRates = rates
            data.ForwardRate = CalculateForwardRate(data.underlyingRate, rates, data.dte_calculate_value, data.daysToExpire.daysInYear)

            If IsUsingStrike Then
                data.Strike = DiscountRate.GetValueOrDefault
            ElseIf OverrideVolatility IsNot Nothing Then
                data.Strike = ComputeAdjustedPrice(data.underlyingRate, data.ForwardRate, data.daysToExpire, data.NTD_synthetic, near, far, data.dte_calculate_value, feed.Type, rates.Domestic, rates.Foreign, CDbl(OverrideVolatility))
            Else
                data.Strike = ComputeAdjustedPrice(data.underlyingRate, data.ForwardRate, data.daysToExpire, data.NTD_synthetic, near, far, data.dte_calculate_value, feed.Type, rates.Domestic, rates.Foreign)
            End If

            Dim nearSettings As IPricesSettings = If(near Is Nothing, Nothing, near.Settings)
            Dim nearVol As volStatusCache = ComputeVolatilityStatus(nearSettings, feed.Type, data.Strike, data.ForwardRate, False)
            If far Is Nothing Then
                data.volatility = volCache.CreateCache(nearVol)
            Else
                data.volatility = InterpolateVolatility(data.daysToExpire, data.NTD_synthetic, near.DayCache, far.DayCache, nearVol, ComputeVolatilityStatus(far.Settings, feed.Type, data.Strike, data.ForwardRate, False), AllowOneOfOutRangeMaxDTE, OverrideVolatility)
            End If

            data.Premium = calculateRawPremium(data.underlyingRate, data.Strike, data.dte_calculate_value, data.volatility.Trader, rates, data.daysToExpire.daysInYear)
            Dim cp As Integer = If(internalOptionType = fxbOptionType.Call_, 1, -1)
            data.ForwardIntrinsicValue = Math.Max(0, cp * (data.ForwardRate - data.Strike))
            data.SpotIntrinsicValue = Math.Max(0, cp * (data.underlyingRate - data.Strike))
            Return data
        End Function

        ''' <summary>
        ''' The model's settings points for the expiry: the entry on or before it and, unless that
        ''' one is on the expiry day, the entry after it.
        ''' </summary>
        Private Shared Function BuildLeg(model As ICompanySettings, expiry As Date, dateOfOption As Date, calendar As CFXCalendar, sym As ISymbol) As OptionLeg
            Dim leg As New OptionLeg
            Dim settings As CCompanySettings = TryCast(model, CCompanySettings)
            If settings Is Nothing Then Return leg
            Dim entries As SortedList(Of Date, IPricesSettings) = settings.SettingsData.SettingsCollection
            SyncLock CType(entries, ICollection).SyncRoot
                Dim lower As IPricesSettings = Nothing
                Dim upper As IPricesSettings = Nothing
                For Each entry As KeyValuePair(Of Date, IPricesSettings) In entries
                    If entry.Key <= expiry.Date Then
                        lower = entry.Value
                    Else
                        upper = entry.Value
                        Exit For
                    End If
                Next
                For Each point As IPricesSettings In {lower, upper}
                    If point Is Nothing Then Continue For
                    leg.Points.Add(New OptionPoint With {.Settings = point, .DayCache = calendar(dateOfOption, point.ExpirationDate, sym.CCY1, sym.CCY2)})
                    If point.ExpirationDate.Date = expiry.Date Then Exit For
                Next
            End SyncLock
            Return leg
        End Function

        ''' <summary>
        ''' Domestic and foreign rates of the company's settings for the days to each settings
        ''' point, interpolated to the option's days.
        ''' </summary>
        Private Function PointRates(leg As OptionLeg, target As CFXCalendar.dteDayCache) As InterestRates
            Dim rates As New List(Of IRValues)
            For Each point As OptionPoint In leg.Points
                rates.Add(New IRValues(ReadRateForTenor(point.DayCache.calendar), ReadDiscountForTenor(point.DayCache.calendar)))
            Next
            If rates.Count = 0 Then Return New InterestRates(New IRValues(ReadRateForTenor(target.calendar), ReadDiscountForTenor(target.calendar)))
            If rates.Count = 1 Then Return CalculateInterestRates(target, leg.Points(0).DayCache, leg.Points(0).DayCache, rates(0), Nothing)
            Return CalculateInterestRates(target, leg.Points(0).DayCache, leg.Points(1).DayCache, rates(0), rates(1))
        End Function

#End Region

#Region "Greeks (Garman-Kohlhagen)"

        ''' <summary>d1 of the Garman-Kohlhagen formula; False when spot, strike, time or volatility give none.</summary>
        Private Shared Function TryGetD1(spot As Double, strike As Double, years As Double, vol As Double, rd As Double, rf As Double, ByRef d1 As Double) As Boolean
            Dim vSqrtT As Double = vol * Math.Sqrt(years)
            If Not (vSqrtT * spot * strike > 0) Then Return False
            d1 = (Math.Log(spot / strike) + (rd - rf + vol * vol / 2.0) * years) / vSqrtT
            Return True
        End Function

        Private Function ComputeGamma(ByVal cp As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal rd As Double, ByVal rf As Double, ByVal daysInYear As Integer) As Double
            Return ComputePipSizedPremium(cp, spot, strike, dte, vol, rd, rf, False, daysInYear)
        End Function

        ''' <summary>The premium's change for one volatility point (0.01).</summary>
        Private Function ComputeVega(ByVal cp As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal rd As Double, ByVal rf As Double, ByVal daysInYear As Integer) As Double
            Dim t As Double = dte / daysInYear
            Dim d1 As Double
            If Not TryGetD1(spot, strike, t, vol, rd, rf, d1) Then Return 0
            Return spot * Math.Exp(-rf * t) * NormalDensity(d1) * Math.Sqrt(t) / 100
        End Function

        ''' <summary>The premium's change over one day.</summary>
        Private Function ComputeTheta(ByVal cp As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal rd As Double, ByVal rf As Double, ByVal daysInYear As Integer) As Double
            Dim t As Double = dte / daysInYear
            Dim d1 As Double
            If Not TryGetD1(spot, strike, t, vol, rd, rf, d1) Then Return 0
            Dim x As Integer = If(cp = fxbOptionType.Call_, 1, -1)
            Dim d2 As Double = d1 - vol * Math.Sqrt(t)
            Dim perYear As Double = -spot * Math.Exp(-rf * t) * NormalDensity(d1) * vol / (2 * Math.Sqrt(t)) +
                x * (rf * spot * Math.Exp(-rf * t) * NormalCdf(x * d1) - rd * strike * Math.Exp(-rd * t) * NormalCdf(x * d2))
            Return perYear / daysInYear
        End Function

        ''' <summary>The premium's change for one point (0.01) of the domestic rate.</summary>
        Private Function ComputeRho(ByVal cp As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal rd As Double, ByVal rf As Double, ByVal daysInYear As Integer) As Double
            Dim t As Double = dte / daysInYear
            Dim d1 As Double
            If Not TryGetD1(spot, strike, t, vol, rd, rf, d1) Then Return 0
            Dim x As Integer = If(cp = fxbOptionType.Call_, 1, -1)
            Return x * strike * t * Math.Exp(-rd * t) * NormalCdf(x * (d1 - vol * Math.Sqrt(t))) / 100
        End Function

#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            CacheToken.Clear()
            _companyPrices = Nothing
            CompanyPricesStore = Nothing
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
