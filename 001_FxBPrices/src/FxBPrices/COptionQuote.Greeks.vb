' Derives a quote's volatility and option Greeks from pricing settings and cached feed data.
' ComputeVolatilityStatus limits the ATM-forward and input values with ClampToRange against the
' market's strike bounds. It picks a smile model by feed type, either ComputeWeightedSeries or
' ComputeSmileVolatility, caps the result at a multiple of ATM volatility, and returns volatility,
' status and the limited inputs together in a volStatusCache. GreekData rounds GreekDataRaw, and
' GreekDataRaw calls GetGreekValue. GetGreekValue either averages the first and second feed caches
' or reads one price type's cache, then dispatches to the pricing function for the requested
' Greek.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements System.IDisposable
    Implements IOptionQuote

#Region "Greeks"

#Region "Volatility status determination"
    Private Function ComputeVolatilityStatus(ByRef voloptions As IPricesSettings, ByVal mkt As FeedTypes, ByVal ATMF As Double, ByVal InputVolatility As Double, ByVal force_applied_values_override As Boolean) As volStatusCache
        Dim VolatilityAtm As Double, VolatilityForward As Double, atmVol As Double, volatility As Double
        Dim minimumstrike As Double, maximumstrike As Double, maxVolatility As Double
        Dim MaximumVolatilityPercent As Double
        Dim applied_override As Boolean
        Dim status As genericStatus = genericStatus.Success
        ' A set OverrideVolatility skips all range and cap checks, so status stays Success and the
        ' inputs are stored as given.
        If OverrideVolatility IsNot Nothing Then GoTo ExitPathOverrideVolatility

        atmVol = voloptions.SettingsData(SettingValueTypes.AtmVolatility)
        ' Written as "Not > 0" so that zero, negative and NaN ATM volatility all take the failure
        ' path with volatility 0.
        If Not atmVol > 0 Then GoTo ExitPathNoVolatility

        minimumstrike = voloptions.MinimumStrike(mkt)
        maximumstrike = voloptions.MaximumStrike(mkt)

        Try
            ' A multiple of Double.MaxValue, or an exception while reading it, means no cap. The
            ' check avoids multiplying MaxValue up to infinity. Example: ATM 0.10 with multiple 3
            ' caps the result at 0.30.
            MaximumVolatilityPercent = CompanyPricesStore.MaxVolatilityMultipleOfAtm
            If MaximumVolatilityPercent < Double.MaxValue Then
                maxVolatility = atmVol * MaximumVolatilityPercent
            Else
                maxVolatility = Double.MaxValue
            End If
        Catch ex As Exception
            maxVolatility = Double.MaxValue
        End Try

        applied_override = False

        ' Both inputs go through ClampToRange with the strike bounds, and a change to either one
        ' sets applied_override.
        VolatilityAtm = ClampToRange(minimumstrike, maximumstrike, ATMF)
        VolatilityForward = ClampToRange(minimumstrike, maximumstrike, InputVolatility)
        If VolatilityAtm <> ATMF Then applied_override = True
        If VolatilityForward <> InputVolatility Then applied_override = True

        ' With the force flag set, the limited values are still used, but status is not lowered to
        ' OutOfRange.
        If Not force_applied_values_override Then
            If applied_override Then status = genericStatus.OutOfRange
        End If

        ' The range test uses the numeric enum values, so every feed type whose value lies between
        ' ExternalFeed and ManualFeed uses the weighted series. The limited ATM value is passed as
        ' the strike and the limited input as the forward.
        Select Case mkt
            Case FeedTypes.ExternalFeed To FeedTypes.ManualFeed
                volatility = ComputeWeightedSeries(VolatilityAtm, mkt, voloptions, VolatilityForward)
            Case Else
                volatility = ComputeSmileVolatility(VolatilityAtm, VolatilityForward)
        End Select

        ' "Or" evaluates both tests. A non-positive or NaN result becomes InvalidVolatility with
        ' status Failed, and a result above the cap is cut to the cap with status OutOfRange,
        ' replacing any earlier status.
        If volatility <= 0 Or Double.IsNaN(volatility) Then
            volatility = InvalidVolatility
            status = genericStatus.Failed
        ElseIf volatility > maxVolatility Then
            volatility = maxVolatility
            status = genericStatus.OutOfRange
        End If

        GoTo ExitPath

ExitPathNoVolatility:
        volatility = 0
        status = genericStatus.Failed
        GoTo ExitPath

ExitPathOverrideVolatility:
        volatility = CDbl(OverrideVolatility)
        VolatilityAtm = ATMF
        VolatilityForward = InputVolatility

ExitPath:
        ' The same volatility is passed for both of the first two cache values.
        ComputeVolatilityStatus = volStatusCache.CreateCache(volatility, volatility, status, VolatilityAtm, VolatilityForward)
    End Function
#End Region

    ''' <summary>
    ''' Quadratic smile in simple moneyness m = strike/forward - 1, read from lookupModel0Cache
    ''' rather than from the caller's settings. At or above cutoff*forward it uses the call skew and
    ''' curvature. Below it uses the put terms, with the skew subtracted so that a positive put skew
    ''' raises volatility for negative m. Example: ATM plus base 0.10, callSkew 0.2, callCurvature
    ''' 0.5, m = 0.1 gives 0.10 + 0.02 + 0.005 = 0.125.
    ''' </summary>
    Private Function ComputeSmileVolatility(ByVal strike As Double, ByVal forward As Double) As Double

        Dim s_1 As IPricesSettings = lookupModel0Cache
        Dim cutoff As Double = s_1.SettingsData(SettingValueTypes.SmileCutoff)
        Dim atmVol As Double = s_1.SettingsData(SettingValueTypes.AtmVolatility)
        Dim putSkew As Double = s_1.SettingsData(SettingValueTypes.PutSkew)
        Dim putCurvature As Double = s_1.SettingsData(SettingValueTypes.PutCurvature)
        Dim callSkew As Double = s_1.SettingsData(SettingValueTypes.CallSkew)
        Dim callCurvature As Double = s_1.SettingsData(SettingValueTypes.CallCurvature)

        If strike >= cutoff * forward Then
            ComputeSmileVolatility = atmVol + BaseVolatility + callSkew * ((strike / forward) - 1) + callCurvature * ((strike / forward) - 1) ^ 2
        Else
            ComputeSmileVolatility = atmVol + BaseVolatility - putSkew * ((strike / forward) - 1) + putCurvature * ((strike / forward) - 1) ^ 2
        End If
    End Function


    ''' <summary>
    ''' Polynomial in log-moneyness whose constant term is ATM plus BaseVolatility, with slots 1 to
    ''' 6 as coefficients and zero coefficients skipped. For GscPlugin and ManualFeed, a negative
    ''' log ratio uses slots 1 to 3 with powers 1 to 3, and a positive one uses slots 4 to 6 with
    ''' powers 1 to 3. Other feeds use all six slots with powers 1 to 6.
    ''' </summary>
    Private Function ComputeWeightedSeries(ByVal strikeValue As Double, ByVal feedType As FeedTypes, ByVal voloptions As IPricesSettings, ByVal forwardValue As Double) As Double
        Dim series As Double

        Dim vy(0 To 6) As Double
        vy(0) = voloptions.SettingsData(SettingValueTypes.AtmVolatility)
        vy(1) = voloptions.SettingsData(SettingValueTypes.PutSkew)
        vy(2) = voloptions.SettingsData(SettingValueTypes.CallSkew)
        vy(3) = voloptions.SettingsData(SettingValueTypes.PutCurvature)
        vy(4) = voloptions.SettingsData(SettingValueTypes.CallCurvature)
        vy(5) = voloptions.SettingsData(SettingValueTypes.SmileWing)
        vy(6) = voloptions.SettingsData(SettingValueTypes.SmileCutoff)
        Dim rat As Double
        Dim cnt As Integer
        Dim part As Double

        vy(0) = vy(0) + BaseVolatility
        'calculate log of (strike / forward)
        rat = Math.Log(strikeValue / forwardValue)

        series = vy(0)

        ' When strike equals forward the log is 0 and the result is just ATM plus BaseVolatility.
        If rat <> 0 Then
            For cnt = 1 To 6
                If vy(cnt) = 0 Then
                    'don't process this one
                Else
                    part = 0
                    If feedType = FeedTypes.GscPlugin Or feedType = FeedTypes.ManualFeed Then
                        If rat < 0 Then
                            If cnt < 4 Then
                                part = rat ^ cnt
                            Else
                                part = 0
                            End If
                        ElseIf cnt >= 4 Then
                            ' Example for a plugin feed with rat = 0.1: series = vy(0) + vy(4)*0.1
                            ' + vy(5)*0.01 + vy(6)*0.001.
                            part = rat ^ (cnt - 3)
                        Else
                            part = 0
                        End If
                    Else
                        part = rat ^ cnt
                    End If
                    series = series + vy(cnt) * part
                End If
            Next cnt
        End If

        ComputeWeightedSeries = series
    End Function

    ''' <summary>
    ''' Walks the feeds in list order and stops at the first one whose FeedUsed model index finds a
    ''' non-null entry in _companyPrices.SettingsModels. Lookup exceptions are swallowed and the
    ''' walk goes on. If no feed matches, the last feed examined is returned, or Nothing when the
    ''' list is empty.
    ''' </summary>
    Private ReadOnly Property firstFeedInfo() As OptionFeedInfo
        Get
            Dim feedInfo As OptionFeedInfo
            Dim c As Integer, c1 As Integer, c2 As Integer

            Dim ovld As List(Of Integer) = Me.UseSettingsFeeds
            feedInfo = Nothing
            c2 = ovld.Count - 1
            For c = 0 To c2
                c1 = ovld(c)
                feedInfo = CompanyPricesStore.SettingsFeeds(c1)
                Dim modelIndex As Integer = feedInfo(PriceValueTypes.FeedUsed)
                Try
                    If _companyPrices.SettingsModels(modelIndex) IsNot Nothing Then Exit For
                Catch ex As Exception
                End Try
            Next
            firstFeedInfo = feedInfo

        End Get
    End Property

    ''' <summary>
    ''' FeedOverrides take precedence over the store's best list, and an empty list replaces Nothing
    ''' so callers can iterate without a null check.
    ''' </summary>
    Private ReadOnly Property UseSettingsFeeds() As List(Of Integer)
        Get
            Dim feeds As List(Of Integer) = Nothing
            If FeedOverrides IsNot Nothing Then
                feeds = CompanyPricesStore.GetFilteredSettingsFeeds(FeedOverrides)
            ElseIf CompanyPricesStore IsNot Nothing Then
                feeds = CompanyPricesStore.BestSettingsFeedsList
            End If
            If feeds Is Nothing Then feeds = New List(Of Integer)
            Return feeds
        End Get
    End Property

#Region "Greek data retrieval"

    ''' <summary>
    ''' Greeks from a single price type's cache, unrounded.
    ''' </summary>
    Public Overridable Function GreekDataRaw(ByVal greekType As GreekValueTypes, ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.GreekDataRaw
        Return GetGreekValue(greekType, False, priceType)
    End Function

    ''' <summary>
    ''' Greeks from the average of the first and second feeds, unrounded.
    ''' </summary>
    Public Overridable Function GreekDataRaw(ByVal greekType As GreekValueTypes) As Double Implements IOptionQuote.GreekDataRaw
        Return GetGreekValue(greekType, True)
    End Function


    Public Overridable Function GreekData(ByVal greekType As GreekValueTypes, ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.GreekData
        ' Same value as GreekDataRaw, rounded to this quote's RoundDecimals.
        Return modSharedFunctions.RoundPrice(GreekDataRaw(greekType, priceType), Me.RoundDecimals)
    End Function
    Public Overridable Function GreekData(ByVal greekType As GreekValueTypes) As Double Implements IOptionQuote.GreekData
        Return modSharedFunctions.RoundPrice(GreekDataRaw(greekType), Me.RoundDecimals)
    End Function

    Private Function GetGreekValue(ByVal greekType As GreekValueTypes, _
                                   ByVal allData As Boolean, _
                                   Optional ByVal priceType As PriceValueTypes = 0) As Double

        Dim greekValue As Double
        Dim rd As Double, rf As Double, dte As Double, spot As Double, vol As Double, strike As Double
        Dim daysInYear As Integer
        Dim poFF As accountOptionDataCache, poFO As accountOptionDataCache
        Dim domesticFO As Double, domesticFF As Double

        ' Without company prices every Greek is 0.
        If _companyPrices Is Nothing Then
            GetGreekValue = 0
            Exit Function
        End If

        ' Fills the FeedUsed account data first, so the caches read below have been computed.
        If Not HasAccountData(PriceValueTypes.FeedUsed) Then GetPriceWithOptions(PriceValueTypes.FeedUsed, False, True)

        rd = 0
        rf = 0
        strike = 0

        If allData Then
            poFF = GetCachedOptionData(PriceValueTypes.FeedUsed)
            poFO = GetCachedOptionData(PriceValueTypes.SecondFeed)
            ' Both feeds need interest rates; otherwise every input stays at zero and the Greeks
            ' are computed from zeros.
            If poFF.interestRates IsNot Nothing AndAlso poFO.interestRates IsNot Nothing Then
                domesticFO = poFO.interestRates.Domestic
                domesticFF = poFF.interestRates.Domestic
                ' Each input is the mean of the two feeds. Example: domestic rates 0.02 and 0.04
                ' give rd = 0.03. Days to expiry and days in year come from the first feed only.
                rd = (domesticFO + domesticFF) / 2
                rf = (poFO.interestRates.Foreign + poFF.interestRates.Foreign) / 2
                dte = poFF.dte_calculate_value
                spot = (poFF.underlyingRate + poFO.underlyingRate) / 2
                vol = (poFF.volatility.Trader + poFO.volatility.Trader) / 2
                daysInYear = poFF.daysToExpire.daysInYear
                ' With a cached rate, the strike is recomputed through ComputeAdjustedPrice from
                ' the averaged spot, the rates and the averaged raw volatility, instead of
                ' averaging the two strikes.
                If CachedRate.HasValue Then
                    Dim rawVolatility As Double = (poFF.volatility.Raw + poFO.volatility.Raw) / 2
                    strike = ComputeAdjustedPrice(spot, spot, poFF.daysToExpire, poFF.NTD_synthetic, Nothing, Nothing, poFF.dte_calculate_value, poFF.feedInfoUsed.Type, rd, rf, rawVolatility)
                Else
                    strike = (poFF.Strike + poFO.Strike) / 2
                End If
            End If
        Else
            Dim cache As accountOptionDataCache = GetCachedOptionData(priceType)
            ' A missing cache or missing rates leaves the inputs at zero, as in the averaged
            ' branch.
            If cache IsNot Nothing AndAlso cache.interestRates IsNot Nothing Then
                rd = cache.interestRates.Domestic
                rf = cache.interestRates.Foreign
                dte = cache.dte_calculate_value
                spot = cache.underlyingRate
                vol = cache.volatility.Trader
                strike = cache.Strike
                daysInYear = cache.daysToExpire.daysInYear
            End If
        End If

        ' Delta is passed through ApplyOptionSign, Premium is requested with its flag set to True,
        ' and Strike returns the strike input itself. Any Greek type not listed returns 0.
        Select Case greekType
            Case GreekValueTypes.Delta
                greekValue = ApplyOptionSign(ComputeOptionSensitivity(internalOptionType, spot, strike, dte, vol, rd, rf, daysInYear))
            Case GreekValueTypes.Premium
                greekValue = ComputePipSizedPremium(internalOptionType, spot, strike, dte, vol, rd, rf, True, daysInYear)
            Case GreekValueTypes.Gamma
                greekValue = ComputeGamma(internalOptionType, spot, strike, dte, vol, rd, rf, daysInYear)
            Case GreekValueTypes.Vega
                greekValue = ComputeVega(internalOptionType, spot, strike, dte, vol, rd, rf, daysInYear)
            Case GreekValueTypes.Theta
                greekValue = ComputeTheta(internalOptionType, spot, strike, dte, vol, rd, rf, daysInYear)
            Case GreekValueTypes.Rho
                greekValue = ComputeRho(internalOptionType, spot, strike, dte, vol, rd, rf, daysInYear)
            Case GreekValueTypes.Strike
                greekValue = strike
        End Select
        GetGreekValue = greekValue

    End Function

#End Region

#End Region


End Class
End Namespace
