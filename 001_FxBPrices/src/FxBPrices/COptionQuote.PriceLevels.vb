' Resolves one option price value from a sorted price-depth cache, builds per-type price levels
' with bid/offer margins and a minimum spread, and interpolates volatility between two
' expirations. ResolvePrice reads the cached levels and the first account-data entry for the
' requested type, calls RefreshPrices when either is absent or stale, then returns the Raw, Trader
' or Core figure. BuildPriceLevels turns dictionaries of level values and exceptions into
' priceDataLevels records, treating the long bid and offer as one pair. The first
' InterpolateVolatility overload takes the expirations from the request's Points and hands them to
' the second, which combines the long and short vol caches.
Option Strict On
Option Explicit On

Imports FxBPricesInterfaces
Imports FxBPricesExport

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IOptionQuote
    Implements IDisposable

#Region " PRIVATE METHODS "

#Region " PRICES"

    ''' <summary>
    ''' Returns 0 when _companyPrices is Nothing, and Double.MinValue when no level exists or its
    ''' exception is handled by returnMinValue. returnRawValue outranks returnTraderValue; with both
    ''' False the Core value is used.
    ''' </summary>
    Private Function ResolvePrice(ByVal pricePart As PriceValueTypes, ByVal returnRawValue As Boolean, ByVal returnTraderValue As Boolean) As Double

        Dim priceDepth As CachedPriceEntry
        Dim priceData As priceDataLevels
        Dim cache As accountOptionDataCache
        Dim mustRecalculate As Boolean
        Dim dataAvailable As Boolean
        Dim derivedResult As Double = 0

        Trace("ResolvePrice: begin")

        If _companyPrices IsNot Nothing Then

            priceDepth = getSortedPriceDepth
            priceData = Nothing
            priceDepth.PriceLevelsByType.TryGetValue(pricePart, priceData)
            cache = Nothing
            mustRecalculate = False
            Trace("ResolvePrice: price levels read from cache")

            If priceData IsNot Nothing Then
                Dim globalBidOfferData As accountOptionDataCacheList = Nothing
                ' Only the first entry of the account list acts as the cache, so an empty list
                ' leaves cache Nothing and forces a refresh.
                If priceDepth.AccountDataByType.TryGetValue(pricePart, globalBidOfferData) Then
                    If globalBidOfferData.Count > 0 Then
                        cache = globalBidOfferData(0)
                    End If
                    Trace("ResolvePrice: account data read from cache")
                    If cache IsNot Nothing Then
                        mustRecalculate = cache.NeedsRecalculation(CacheTimeout_ms, Me)
                    End If
                End If
            End If

            Trace("ResolvePrice: cache lookup completed")
            Trace("ResolvePrice: evaluating cache state")

            'Prices are refreshed when there are no data for the required value or the cache is expired.
            If priceData Is Nothing OrElse cache Is Nothing OrElse mustRecalculate Then
                Trace("ResolvePrice: refreshing prices")
                RefreshPrices(pricePart, CacheTimeout_ms)
                Trace("Cannot calculate prices using trader depth")
                ' Reads getSortedPriceDepth again rather than the priceDepth captured above, so
                ' this lookup does not rest on the reference taken before the refresh.
                getSortedPriceDepth.PriceLevelsByType.TryGetValue(pricePart, priceData)
            End If

            dataAvailable = True
            ' With a NoDataBehavior other than the two listed cases, dataAvailable stays True and
            ' the value is returned even though an exception is recorded.
            If priceData IsNot Nothing AndAlso priceData.Exception IsNot Nothing Then
                Select Case NoDataBehavior
                    Case NoDataHandlingMode.returnMinValue
                        dataAvailable = False
                    Case NoDataHandlingMode.throwException
                        Trace("ResolvePrice: end")
                        Throw New Exception("Exception raised while extracting trader price (" & priceData.Exception.Message, priceData.Exception)
                End Select
            ElseIf priceData Is Nothing Then
                dataAvailable = False
            End If

            If dataAvailable Then
                If returnRawValue Then
                    derivedResult = priceData.Raw
                ElseIf returnTraderValue Then
                    derivedResult = priceData.Trader
                Else
                    derivedResult = priceData.Core
                End If
            Else
                derivedResult = Double.MinValue
            End If

        Else
            derivedResult = 0
        End If

        Trace("ResolvePrice: end")
        Return derivedResult

    End Function

    ''' <summary>
    ''' Precondition: if either long points key is present, both must be in levels, since both are
    ''' read through the indexer.
    ''' </summary>
    Private Function BuildPriceLevels(ByVal levels As Dictionary(Of PriceValueTypes, Double), _
                                              ByVal exceptions As Dictionary(Of PriceValueTypes, Exception), ByVal bidMargin As Double, ByVal offerMargin As Double, ByVal minimumSpread As Double) As Dictionary(Of PriceValueTypes, priceDataLevels)

        Dim bid As Double
        Dim offer As Double
        Dim adjustedBid As Double
        Dim adjustedOffer As Double
        Dim levelValue As Double
        Dim rawValue As Double
        Dim points As Double
        Dim bidPoints As Double
        Dim offerPoints As Double
        Dim bidShortfall As Double

        Trace("BuildPriceLevels: begin")

        Dim bidException As Exception = Nothing
        Dim offerException As Exception = Nothing

        If levels.ContainsKey(PriceValueTypes.longPointsBid) Or levels.ContainsKey(PriceValueTypes.longPointsOffer) Then
            bid = levels(PriceValueTypes.longPointsBid)
            offer = levels(PriceValueTypes.longPointsOffer)
            exceptions.TryGetValue(PriceValueTypes.longPointsBid, bidException)
            exceptions.TryGetValue(PriceValueTypes.longPointsOffer, offerException)

            ' A failed side is rebuilt from the other at exactly minimumSpread; when both sides
            ' failed only the bid is rebuilt. Example: failed bid, offer 10.5, minimumSpread 2
            ' gives bid 8.5.
            If bidException IsNot Nothing Then
                bid = offer - minimumSpread
            ElseIf offerException IsNot Nothing Then
                offer = bid + minimumSpread
            End If

            ' A spread that is too narrow is widened symmetrically around the mid. Example: bid
            ' 10, offer 10.5, minimumSpread 2 gives mid 10.25, adjustedBid 9.25, adjustedOffer
            ' 11.25.
            If offer - bid < minimumSpread Then
                adjustedBid = (bid + offer) / 2 - minimumSpread / 2
                adjustedOffer = (bid + offer) / 2 + minimumSpread / 2
                ' Near zero the bid is floored and the offer pushed up instead. Example: bid 0.1,
                ' offer 0.2, minimumSpread 1 gives adjustedBid -0.35, floored to 0, and
                ' adjustedOffer Max(1, 1) = 1.
                If adjustedBid <= 0.00005 Then
                    If adjustedBid < 0 Then
                        adjustedBid = 0
                    End If
                    adjustedOffer = Math.Max(adjustedBid + minimumSpread, minimumSpread)
                End If
            Else
                adjustedBid = bid
                adjustedOffer = offer
            End If
        End If

        Dim myInterpolatedLevels As New Dictionary(Of PriceValueTypes, priceDataLevels)

        For Each interpolatedLevel As KeyValuePair(Of PriceValueTypes, Double) In levels

            levelValue = interpolatedLevel.Value
            ' For the long points keys rawValue is not updated; those keys build their records
            ' from bid, offer and the adjusted values instead.
            If Not interpolatedLevel.Key = PriceValueTypes.longPointsOffer And Not interpolatedLevel.Key = PriceValueTypes.longPointsBid Then
                rawValue = interpolatedLevel.Value
            End If

            ' Spread points are stored without any margin.
            If interpolatedLevel.Key = PriceValueTypes.longSpreadPoints Or interpolatedLevel.Key = PriceValueTypes.shortSpreadPoints Then
                points = rawValue

            ElseIf interpolatedLevel.Key = PriceValueTypes.longPointsBid Or interpolatedLevel.Key = PriceValueTypes.longPointsOffer Then
                ' Whichever long key comes first adds both long records, and the second key is
                ' then skipped, so the pair is added only once.
                If Not myInterpolatedLevels.ContainsKey(PriceValueTypes.longPointsBid) Then
                    bidShortfall = 0
                    bidPoints = adjustedBid - bidMargin
                    ' A negative bid is clamped to 0 and the shortfall is added to the offer so
                    ' the full margin width is kept. Example: adjustedBid 0.2, bidMargin 0.5 gives
                    ' bidPoints -0.3, then 0, and the offer rises by 0.3.
                    If bidPoints < 0 Then
                        bidShortfall = Math.Abs(bidPoints)
                        bidPoints = 0
                    End If
                    offerPoints = adjustedOffer + offerMargin + bidShortfall
                    ' The unadjusted value is passed twice and the spread-adjusted value third.
                    myInterpolatedLevels.Add(PriceValueTypes.longPointsBid, priceDataLevels.Create(New CPrices.spotPriceCacheBase(bid, bid, adjustedBid), bidPoints, bidException))
                    myInterpolatedLevels.Add(PriceValueTypes.longPointsOffer, priceDataLevels.Create(New CPrices.spotPriceCacheBase(offer, offer, adjustedOffer), offerPoints, offerException))
                End If

            ElseIf interpolatedLevel.Key = PriceValueTypes.shortPointsOffer Then
                points = rawValue + offerMargin

            ElseIf interpolatedLevel.Key = PriceValueTypes.shortPointsBid Then
                ' Unlike the long bid, a short bid clamped at 0 carries no shortfall over to the
                ' offer.
                points = rawValue - bidMargin
                If points < 0 Then
                    points = 0
                End If

            End If

            ' For a key that matches none of the branches above, points is not reassigned and
            ' keeps the value from the previous iteration, or 0 on the first.
            If Not interpolatedLevel.Key = PriceValueTypes.longPointsBid And Not interpolatedLevel.Key = PriceValueTypes.longPointsOffer Then
                Dim levelException As Exception = Nothing
                exceptions.TryGetValue(interpolatedLevel.Key, levelException)
                myInterpolatedLevels.Add(interpolatedLevel.Key, priceDataLevels.Create(New CPrices.spotPriceCacheBase(levelValue, levelValue, rawValue), points, levelException))
            End If

        Next

        Trace("BuildPriceLevels: end")
        Return myInterpolatedLevels

    End Function

#End Region

#Region " VOLS"

    ''' <summary>
    ''' Straight-line interpolation through (x0, y0) and (x1, y1). Example: x 15, x0 10, x1 20, y0
    ''' 1, y1 3 gives 2. When x1 equals x0 the Double division yields an infinite or NaN result.
    ''' </summary>
    Private Shared Function Interpolate(ByVal x As Double, ByVal x0 As Double, ByVal x1 As Double, ByVal y0 As Double, ByVal y1 As Double) As Double
        Return y0 + (x - x0) / (x1 - x0) * (y1 - y0)
    End Function

    ''' <summary>
    ''' Points must hold at least one entry; with only one, the next expiration passed on is
    ''' Nothing.
    ''' </summary>
    Private Shared Function InterpolateVolatility(ByVal dteMatCalendar As CFXCalendar.dteDayCache, ByVal requestedExpiry As Double, ByRef requestCache As OptionLeg, ByRef LongVol As volStatusCache, ByRef ShortVol As volStatusCache, ByVal cacheIndex As Integer, ByVal logger As Object) As volCache

        Dim volCacheExpiration As CFXCalendar.dteDayCache = requestCache.Points(0).DayCache
        Dim nextVolCacheExpiration As CFXCalendar.dteDayCache = Nothing

        If requestCache.Points.Count > 1 Then
            nextVolCacheExpiration = requestCache.Points(1).DayCache
        End If

        Return InterpolateVolatility(dteMatCalendar, requestedExpiry, volCacheExpiration, nextVolCacheExpiration, LongVol, ShortVol, cacheIndex, logger)

    End Function

    ''' <summary>
    ''' This function interpolates volatility data between two expirations before caching it.
    ''' </summary>
    Private Shared Function InterpolateVolatility(ByVal dteMatCalendar As CFXCalendar.dteDayCache, ByVal requestedExpiry As Double, ByVal volCacheExpiration As CFXCalendar.dteDayCache, ByVal nextVolCacheExpiration As CFXCalendar.dteDayCache, ByRef LongVol As volStatusCache, ByRef ShortVol As volStatusCache, ByVal cacheIndex As Integer, ByVal logger As Object) As volCache

        ' The three branches are exclusive: a non-null logger passes LongVol through without
        ' interpolating; if either side is Nothing the existing side, or NullCache, is used; only
        ' when both exist is a weighted volatility computed.
        Dim intStatus As genericStatus
        Dim interpolatedVol As Double
        Dim interpolExpirationData As List(Of Double)
        Dim partiallyAvailable As Boolean
        Dim intPrevVol As volStatusCache = modSharedFunctions.NullCache
        Dim longCache As volStatusCache = Nothing
        Dim shortCache As volStatusCache = Nothing

        If logger IsNot Nothing Then
            longCache = LongVol
            shortCache = ShortVol
            intPrevVol = LongVol

        ElseIf LongVol Is Nothing OrElse ShortVol Is Nothing Then
            If LongVol IsNot Nothing Then
                intPrevVol = LongVol
            ElseIf ShortVol IsNot Nothing Then
                intPrevVol = ShortVol
            End If

        Else
            interpolatedVol = 0
            intStatus = genericStatus.Failed
            longCache = LongVol
            shortCache = ShortVol

            ' If either raw vol is 0 no interpolation runs, and the result is 0 with Failed
            ' status.
            If LongVol.Raw <> 0 And ShortVol.Raw <> 0 Then
                interpolExpirationData = New List(Of Double)
                interpolExpirationData.Add(LongVol.Raw)
                interpolExpirationData.Add(ShortVol.Raw)
                interpolatedVol = CalculateWeightedVolatility(dteMatCalendar, requestedExpiry, volCacheExpiration, nextVolCacheExpiration, interpolExpirationData)

                partiallyAvailable = False
                ' Status precedence: Success needs both sides successful and a positive result,
                ' then InvalidInterpolationData, then Failed, then OutOfRange. Example: Long
                ' Success with Short OutOfRange gives OutOfRange with partiallyAvailable True.
                If LongVol.Status = genericStatus.Success And ShortVol.Status = genericStatus.Success And interpolatedVol > 0 Then
                    intStatus = genericStatus.Success
                ElseIf LongVol.Status = genericStatus.InvalidInterpolationData Or ShortVol.Status = genericStatus.InvalidInterpolationData Then
                    intStatus = genericStatus.InvalidInterpolationData
                ElseIf LongVol.Status = genericStatus.Failed Or ShortVol.Status = genericStatus.Failed Then
                    intStatus = genericStatus.Failed
                ElseIf LongVol.Status = genericStatus.OutOfRange Or ShortVol.Status = genericStatus.OutOfRange Then
                    If LongVol.Status = genericStatus.Success Or ShortVol.Status = genericStatus.Success Then
                        partiallyAvailable = True
                    End If
                    intStatus = genericStatus.OutOfRange
                Else
                    intStatus = genericStatus.Failed
                End If

                If intStatus = genericStatus.OutOfRange Then
                    If partiallyAvailable Then
                        ' A partial OutOfRange is promoted to Success when the next expiration's
                        ' calendar value is no greater than cacheIndex; nextVolCacheExpiration
                        ' must not be Nothing on this path.
                        If nextVolCacheExpiration.calendar <= cacheIndex Then
                            intStatus = genericStatus.Success
                        End If
                    End If
                End If
            End If

            ' The interpolated volatility fills both of the first two fields, with zeros for the
            ' last two.
            intPrevVol = volStatusCache.CreateCache(interpolatedVol, interpolatedVol, intStatus, 0, 0)
        End If

        ' In the one-sided branch longCache and shortCache are still Nothing, so only the logger
        ' and two-sided branches return the source caches.
        Return volCache.CreateCache(intPrevVol, longCache, shortCache)

    End Function

#End Region

#End Region

End Class
End Namespace
