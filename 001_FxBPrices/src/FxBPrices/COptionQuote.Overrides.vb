' Provides the pricing-override settings and price accessors of an option quote, plus a
' Newton-style solver that adjusts a value until a computed premium meets a cached target. Most
' override setters store their value and then replace CacheToken with a new PriceCacheDictionary,
' so prices cached earlier are discarded and recomputed on the next request. The accessors that
' implement IOptionQuote catch exceptions and return 0. When the primary lookup yields 0, the
' underlying and forward accessors fall back to a site price or a computed forward. The price
' accessors route through ResolvePrice and round to a decimal count chosen by a rounding flag.
Imports FxBPricesInterfaces
Imports System.Runtime.InteropServices

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IDisposable, MelneVioInterfaces.IOptionQuote

#Region "LESS COMMONLY USED PROPERTIES"

    ''' <summary>
    ''' Solves iteratively: each pass takes a volatility (fixed, from the near point, or
    ''' interpolated between near and far points), prices the option, and moves currentValue by
    ''' (target − premium) / sensitivity. It stops when the step is 1e-6 or smaller, or after 100
    ''' passes. For example, with target 0.02, premium 0.015 and sensitivity 0.5, the step is 0.01,
    ''' so 1.10 becomes 1.09. It returns 0 on a zero target, a non-positive start or calendar, a
    ''' failed volatility, or a non-positive result.
    ''' </summary>
    Private Function ComputeAdjustedPrice(ByVal startValue As Double, ByVal referenceValue As Double, ByVal dayCache As CFXCalendar.dteDayCache, ByVal daysValue As Double, ByRef nearPoint As OptionPoint, ByRef farPoint As OptionPoint, ByVal pricingInput As Double, ByVal feedType As MelneVioInterfaces.FeedTypes, ByVal domesticInput As Double, ByVal foreignInput As Double, Optional ByVal fixedVolatility As Double = Double.MinValue) As Double
        Dim currentValue, targetValue, stepSize As Double
        Dim iterations As Integer
        Dim volatility, premium, sensitivity As Double
        Dim vol As volCache
        Dim nearStatus, farStatus As volStatusCache
        Dim pricesSettings As MelneVioInterfaces.IPricesSettings
        ComputeAdjustedPrice = 0
        currentValue = startValue
        targetValue = CachedRate.GetValueOrDefault()
        ' Guards against inputs for which no price can be solved, leaving the default result of 0.
        If (targetValue = 0 Or startValue <= 0 Or dayCache.calendar <= 0) Then Exit Function
        stepSize = 1
        iterations = 0
        volatility = 0
        ' The target premium is stored for internalOptionType, so its sign is flipped when the
        ' quote's own option type differs.
        If (Me.OptionType <> internalOptionType) Then targetValue *= -1
        Do While (Math.Abs(stepSize) > 0.000001 And iterations < 100)
            ' Double.MinValue is the "no fixed volatility" sentinel, so callers omit the argument
            ' to use the surface volatility.
            If (fixedVolatility = Double.MinValue) Then
                pricesSettings = nearPoint.Settings
                nearStatus = ComputeVolatilityStatus(pricesSettings, feedType, currentValue, referenceValue, True)
                If (farPoint Is Nothing) Then
                    ' Without a far point the near point's volatility is used directly, with no
                    ' interpolation.
                    vol = volCache.CreateCache(nearStatus)
                Else
                    pricesSettings = farPoint.Settings
                    farStatus = ComputeVolatilityStatus(pricesSettings, feedType, currentValue, referenceValue, True)
                    vol = InterpolateVolatility(dayCache, daysValue, nearPoint.DayCache, farPoint.DayCache, nearStatus, farStatus, AllowOneOfOutRangeMaxDTE, OverrideVolatility)
                End If
                If (vol.Status = genericStatus.Failed) Then
                    ' Zeroing currentValue makes the check after the loop return 0, so a failed
                    ' volatility is reported as no price.
                    currentValue = 0
                    Exit Do
                End If
                volatility = vol.Raw
            Else
                volatility = fixedVolatility
            End If
            premium = ComputeOptionSensitivity(internalOptionType, startValue, currentValue, pricingInput, volatility, domesticInput, foreignInput, dayCache.daysInYear)
            sensitivity = ComputePipSizedPremium(internalOptionType, startValue, currentValue, pricingInput, volatility, domesticInput, foreignInput, False, dayCache.daysInYear)
            stepSize = (targetValue - premium) / sensitivity
            currentValue -= stepSize
            iterations += 1
        Loop
        If (currentValue <= 0) Then Exit Function
        ComputeAdjustedPrice = currentValue
    End Function

    Public Property OverrideForeignInterest() As Nullable(Of Double)
        Get
            ' Missing or non-numeric values both read back as Nothing.
            If Not (DividendYield.HasValue) Then Return Nothing
            If (Not IsNumeric(DividendYield)) Then Return Nothing
            Return DividendYield
        End Get
        Set(ByVal Value As Nullable(Of Double))
            If Value.HasValue Then
                ' A non-numeric value is silently ignored and leaves the previous override and
                ' cache in place; Nothing clears the override.
                If (Not IsNumeric(Value)) Then Exit Property
            End If
            DividendYield = Value
            ' A new cache dictionary drops prices computed under the old override.
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property
    Public Property ATMVolatilityAdjustment() As Double
        Get
            Return BaseVolatility
        End Get
        Set(ByVal Value As Double)
            ' Unlike the other overrides, this setter leaves CacheToken alone, so cached prices
            ' are not reset.
            BaseVolatility = Value
        End Set
    End Property
    Public Property OverrideDomesticInterest() As Nullable(Of Double)
        Get
            If (Not RateShift.HasValue) Then Return Nothing
            If (Not IsNumeric(RateShift)) Then Return Nothing
            Return RateShift
        End Get
        Set(ByVal Value As Nullable(Of Double))
            If Value.HasValue Then
                If (Not IsNumeric(Value)) Then Exit Property
            End If
            RateShift = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property
    Public Property OverrideDateOfOption() As Nullable(Of Date)
        Get
            Return SettingsDateOverride
        End Get
        Set(ByVal Value As Nullable(Of Date))
            ' The cache is reset only on a real change: Nothing to Nothing and same-date
            ' assignments exit early.
            If (Not Value.HasValue) Then
                If (Not SettingsDateOverride.HasValue) Then Exit Property
            ElseIf SettingsDateOverride.HasValue Then
                If (Value.Value = SettingsDateOverride.Value) Then Exit Property
            End If
            SettingsDateOverride = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property
    Public Property OverrideUnderlyingValue() As Object
        Get
            If (PendingOverrideA Is Nothing) Then Return Nothing
            If (Not IsNumeric(PendingOverrideA)) Then Return Nothing
            ' The raw Object is stored as given but always returned as Double.
            Return CDbl(PendingOverrideA)
        End Get
        Set(ByVal Value As Object)
            If (Value IsNot Nothing) Then
                If (Not IsNumeric(Value)) Then Exit Property
            End If
            PendingOverrideA = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property
    Public Property OverrideAggregateFeedType() As Nullable(Of MelneVioInterfaces.AggregateFeedType)
        Get
            Return AggregateFeed
        End Get
        Set(ByVal Value As Nullable(Of MelneVioInterfaces.AggregateFeedType))
            AggregateFeed = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property
    Public Property AggregateFeedIncludeOutOfRangeVols() As Boolean
        Get
            Return IsDirty
        End Get
        Set(ByVal Value As Boolean)
            IsDirty = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property
    Public Property OverrideAggregateShowDepth() As Nullable(Of Boolean)
        Get
            Return IsLiveFlag
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            ' This setter does not replace CacheToken, so cached prices survive a change to it.
            IsLiveFlag = Value
        End Set
    End Property
    Public Property OverrideForwardRate() As Nullable(Of Double)
        Get
            If Not (VolatilityShift.HasValue) Then Return Nothing
            ' Whenever set, this value takes precedence over the computed forward in
            ' CalculateForwardRate.
            Return VolatilityShift.GetValueOrDefault()
        End Get
        Set(ByVal Value As Nullable(Of Double))
            VolatilityShift = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property

    Public Property OverrideVolatility() As Object
        Get
            If (PendingOverrideB Is Nothing) Then Return Nothing
            If (Not IsNumeric(PendingOverrideB)) Then Return Nothing
            Return CDbl(PendingOverrideB)
        End Get
        Set(ByVal Value As Object)
            ' Nothing clears the override; the getter also maps a stored non-numeric value to
            ' Nothing.
            If (Value IsNot Nothing) Then
                If (Not IsNumeric(Value)) Then Exit Property
            End If
            PendingOverrideB = Value
            CacheToken = New FxBPricesExport.PriceCacheDictionary
        End Set
    End Property

    ''' <summary>
    ''' Uses GetUnderlyingRate when it yields a non-zero rate; otherwise, or when no price type is
    ''' requested, it falls back to the raw site price of _companyPrices.
    ''' </summary>
    Private Function UnderlyingValue(ByVal priceType As MelneVioInterfaces.PriceValueTypes) As Double Implements MelneVioInterfaces.IOptionQuote.UnderlyingValue
        Dim integ As Double
        Try
            integ = GetUnderlyingRate(priceType)
        Catch Err As Exception
            integ = 0
        End Try
        If (integ = 0 Or priceType = MelneVioInterfaces.PriceValueTypes.NoPriceValueType) Then
            Dim ddr = _companyPrices
            Dim prices = ddr.Prices
            UnderlyingValue = modSharedFunctions.GetSitePrice(prices, modSharedFunctions.SitePriceKind.SiteRaw)
            ' The prices passed to GetSitePrice are written back to the holder after the lookup.
            ddr.Prices = prices
            Return UnderlyingValue
        End If
        Return integ
    End Function

    ''' <summary>
    ''' Uses GetForwardRate when it gives a non-zero rate; otherwise it computes a forward from the
    ''' cached spot, rates and days. Any exception along either path yields 0.
    ''' </summary>
    Private Function ForwardRate(ByVal priceType As MelneVioInterfaces.PriceValueTypes) As Double Implements MelneVioInterfaces.IOptionQuote.ForwardRate
        Dim intRate As Double = 0R
        Try
            intRate = GetForwardRate(priceType)
        Catch ex As Exception
            intRate = 0
        End Try
        Try
            If (intRate = 0 Or priceType = MelneVioInterfaces.PriceValueTypes.NoPriceValueType) Then
                Dim ctrl = GetCachedOptionData(priceType)
                ForwardRate = CalculateForwardRate(ctrl.underlyingRate, ctrl.interestRates, ctrl.dte_calculate_value, ctrl.daysToExpire.daysInYear)
            Else : Return intRate
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Friend Function GetPriceValue(priceType As MelneVioInterfaces.PriceValueTypes) As Double
        GetPriceValue = 0
        Try
            ' Any failure of the forward intrinsic calculation is reported as 0 rather than
            ' thrown.
            Return GetForwardIntrinsicValue(priceType)
        Catch Err As Exception
            Return 0
        End Try
    End Function

    Private Function SpotIntrinsicValue(ByVal priceType As MelneVioInterfaces.PriceValueTypes) As Double Implements MelneVioInterfaces.IOptionQuote.SpotIntrinsicValue
        ' Preset to 0 so that a swallowed exception returns 0.
        SpotIntrinsicValue = 0
        Try
            SpotIntrinsicValue = GetSpotIntrinsicValue(priceType)
        Catch Err As Exception
        End Try
    End Function

    ''' <summary>
    ''' Uses simple-interest carry on a 360-day basis: spot × (1 + rd·d/360) / (1 + rf·d/360). For
    ''' example, spot 1.2, rd 0.05, rf 0.02 and 90 days give 1.2 × 1.0125 / 1.005 ≈ 1.20896.
    ''' </summary>
    Private Function CalculateForwardRate(ByVal spotPrice As Double, ByVal rates As InterestRates, ByVal daysToSettle As Double, ByVal YearInDays As Integer) As Double
        Dim Scc_discount_factor, fwd_forward_value As Double
        Dim ecdc_fwd As Nullable(Of Double) = OverrideForwardRate
        ' An explicit forward override wins over any calculation.
        If ecdc_fwd.HasValue Then
            ecdc_fwd = OverrideForwardRate
            Return ecdc_fwd.Value
        End If
        ' Rates are fractions; both must lie strictly between −1 and 1, otherwise the forward is
        ' 0.
        If (rates.Domestic > -1 And rates.Domestic < 1 And rates.Foreign > -1 And rates.Foreign < 1) Then
            Scc_discount_factor = (1.0# + rates.Foreign * daysToSettle / 360.0#)
            ' A zero foreign factor is replaced by 1 to avoid dividing by zero.
            If (Scc_discount_factor = 0) Then Scc_discount_factor = 1.0#
            fwd_forward_value = spotPrice * (1.0# + rates.Domestic * daysToSettle / 360.0#) / Scc_discount_factor
            ' Overflowing or undefined results are reported as 0, matching the other failure
            ' paths.
            If ((Double.IsInfinity(fwd_forward_value) Or Double.IsNaN(fwd_forward_value))) Then fwd_forward_value = 0
        Else : fwd_forward_value = 0.0#
        End If
        Return fwd_forward_value
    End Function
    Private Function PriceDataUnrounded(ByVal priceType As MelneVioInterfaces.PriceValueTypes) As Double Implements MelneVioInterfaces.IOptionQuote.PriceDataUnrounded
        ' Resolves without rounding and with the include flag set, and skips the decimal rounding
        ' step.
        Return ResolvePrice(priceType, False, True)
    End Function
    Private Function PriceData(ByVal priceType As MelneVioInterfaces.PriceValueTypes) As Double Implements MelneVioInterfaces.IOptionQuote.PriceData
        ' Even with rounding off, the result is still rounded, to RoundLevelsDecimals places.
        Return GetPriceWithOptions(priceType, False, True)
    End Function
    Public Function Price_(ByVal priceType As MelneVioInterfaces.PriceValueTypes, ByVal gr As Boolean, ByVal incs As Boolean) As Double
        ' Public pass-through for callers that choose the rounding and include flags themselves.
        Return GetPriceWithOptions(priceType, gr, incs)
    End Function
    Private Function GetPriceWithOptions(ByVal priceType As MelneVioInterfaces.PriceValueTypes, ByVal UseRounding As Boolean, ByVal includeFlag As Boolean) As Double
        Dim RoundDecs As Integer
        ' The rounding flag selects both the ResolvePrice mode and the decimal count:
        ' RoundDecimals when set, RoundLevelsDecimals otherwise.
        If (Not UseRounding) Then RoundDecs = RoundLevelsDecimals Else RoundDecs = RoundDecimals
        Return modSharedFunctions.RoundPrice(ResolvePrice(priceType, UseRounding, includeFlag), RoundDecs)
    End Function

#End Region

End Class
End Namespace
