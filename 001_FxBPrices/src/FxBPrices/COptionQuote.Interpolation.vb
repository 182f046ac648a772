' Interpolates interest rates and volatilities for an option quote's target date from the quoted
' dates around it. It also reports whether any override is set, reads price increments and the
' minimum spread from settings, and fetches the cached price entry. The shared rate and volatility
' functions use only their arguments, while the instance members read this quote's overrides,
' settings and price cache.
Imports FxBPricesInterfaces
Imports FxBPricesExport
Imports BridgeTraderInterfaces

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements System.IDisposable, IOptionQuote


    ''' <summary>
    ''' Interpolates both currencies' rates on calendar days when both bracketing rates exist. If
    ''' only one side exists, that side's rates are used as they are. If neither exists, the shared
    ''' defaults are returned.
    ''' </summary>
    Friend Shared Function CalculateInterestRates(ByVal target As CFXCalendar.dteDayCache, ByVal lower As CFXCalendar.dteDayCache, ByVal upper As CFXCalendar.dteDayCache, ByRef lowerRates As IRValues, ByRef upperRates As IRValues) As InterestRates
        Dim result As InterestRates = Nothing
        If (lowerRates IsNot Nothing) Then
            If (upperRates IsNot Nothing) Then
                Dim domestic As Double = Interpolate(target.calendar, lower.calendar, upper.calendar, lowerRates.Domestic, upperRates.Domestic)
                Dim foreign As Double = Interpolate(target.calendar, lower.calendar, upper.calendar, lowerRates.Foreign, upperRates.Foreign)
                Dim interpolated As New IRValues(domestic, foreign)
                result = New InterestRates(interpolated, lowerRates, upperRates)
            Else
                result = New InterestRates(lowerRates)
            End If
        ElseIf (upperRates IsNot Nothing) Then
            result = New InterestRates(upperRates)
        Else
            result = modSharedFunctions.DefaultInterestRates
        End If
        Return result
    End Function


    ''' <summary>
    ''' The list must hold at least two caches: index 0 is taken as the lower date and index 1 as
    ''' the upper.
    ''' </summary>
    Friend Shared Function CalculateInterestRates(ByVal target As CFXCalendar.dteDayCache, ByVal caches As List(Of CFXCalendar.dteDayCache), ByRef lowerRates As IRValues, ByRef upperRates As IRValues) As InterestRates
        Return CalculateInterestRates(target, caches(0), caches(1), lowerRates, upperRates)
    End Function

    Private Shared Function CalculateWeightedVolatility( _
    ByVal target As CFXCalendar.dteDayCache, ByVal time As Double, ByVal lower As CFXCalendar.dteDayCache, ByVal upper As CFXCalendar.dteDayCache, ByVal volatilities As List(Of Double)) As Double
        Dim result As Double
        ' With a single volatility or a missing bound there is nothing to weight, so the first
        ' volatility is returned unchanged.
        If (volatilities.Count = 1) OrElse (lower Is Nothing) OrElse (upper Is Nothing) Then
            result = volatilities(0)
        ElseIf (target.calendar <> 0) Then
            Dim scaled As New List(Of Double)
            ' Scaling each volatility by the square root of its day fraction turns it into a
            ' period quantity that can be interpolated. The result is converted back by dividing
            ' by the target's own root day fraction.
            scaled.Add(volatilities(0) * Math.Sqrt((lower.calendar) / (target.daysInYear)))
            scaled.Add(volatilities(1) * Math.Sqrt((upper.calendar) / (target.daysInYear)))
            Dim targetPoint As Double = target.volweight
            Dim lowerPoint As Double = lower.volweight
            Dim upperPoint As Double = upper.volweight
            ' Equal vol weights give no span to interpolate over, so calendar days are used as the
            ' axis instead.
            If (lowerPoint = upperPoint) Then
                targetPoint = target.calendar
                lowerPoint = lower.calendar
                upperPoint = upper.calendar
            End If
            result = Interpolate(targetPoint, lowerPoint, upperPoint, scaled(0), scaled(1)) / Math.Sqrt(target.calendar / target.daysInYear)
        Else
            ' A target with zero calendar days cannot be annualised by its own days, so the
            ' elapsed time is used instead. For example, weight 1, time 0.5 and upper volweight 1
            ' give a factor of 0.5 / 1.5, which is one third of the time-rescaled volatility.
            Dim weight As Double = lower.volweight
            If (weight = 0) Then
                ' A zero weight would make the factor zero, so it is floored at 0.1.
                weight = 0.1
            End If
            Dim scaledVolatility As Double = volatilities(0) * Math.Sqrt(upper.calendar / target.daysInYear)
            result = weight * time / (weight * time + upper.volweight) * scaledVolatility / Math.Sqrt(time / target.daysInYear)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Because two volatilities are always passed, the single-value shortcut applies only when a
    ''' bound is missing.
    ''' </summary>
    Friend Shared Function CalculateVolatilityFromPair(ByVal target As CFXCalendar.dteDayCache, ByVal time As Double, ByVal lower As CFXCalendar.dteDayCache, ByVal upper As CFXCalendar.dteDayCache, ByVal lowerVolatility As Double, ByVal upperVolatility As Double) As Double
        Dim volatilities As New List(Of Double)
        volatilities.Add(lowerVolatility)
        volatilities.Add(upperVolatility)
        Return CalculateWeightedVolatility(target, time, lower, upper, volatilities)
    End Function

    Private Function HasRequiredOverrides() As Boolean

        ' Returns true as soon as any one override is set.
        If (OverrideVolatility Is Nothing) Then
            If OverrideDomesticInterest IsNot Nothing OrElse OverrideForeignInterest IsNot Nothing Then
                Return True
            End If
            If OverrideUnderlyingValue IsNot Nothing Then
                Return True
            End If
            If OverrideForwardRate IsNot Nothing Then
                Return True
            End If
            If OverrideDateOfOption IsNot Nothing Then
                Return True
            End If
            Return OverrideAggregateFeedType IsNot Nothing
        Else
            Return True
        End If
    End Function

    Private ReadOnly Property getSortedPriceDepth() As CachedPriceEntry
        Get
            Me.Trace("")
            ' The cache is discarded when it was created before the account's cache reset date.
            If (CompanyPricesStore IsNot Nothing) AndAlso (System.DateTime.Compare(Me.CacheToken.CreatedUtc,
             CompanyPricesStore.AccountCacheResetDate) < 0) Then
                CacheToken = New PriceCacheDictionary()
            End If
            ' The entry is keyed by the feed setting, option type, expiry, discount rate and
            ' cached rate.
            Dim optionQuoteKey As CachedPriceEntry = CacheToken.GetOrCreate(
             Me.UseSettingsFeeds, Me.internalOptionType, Me.ExpirationDate, Me.DiscountRate,
             Me.CachedRate)
            Me.Trace("")
            Return optionQuoteKey
        End Get
    End Property

    Protected Overridable Function GetPriceIncrement(ByVal pricetype As PriceValueTypes) As Double

        ' Any price type other than OptionAsk gets the bid increment.
        If pricetype = PriceValueTypes.OptionAsk Then
            Return CompanyPricesStore.OptionAskIncrement
        End If
        Return CompanyPricesStore.OptionBidIncrement

    End Function

    Protected Overridable Function GetMinSpread(ByVal settings As IPricesSettings) As Double

        Return settings.SettingsData(SettingValueTypes.MinSpreadBBA)

    End Function


End Class
End Namespace
