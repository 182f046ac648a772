' Prices FX options for a quote with the Garman-Kohlhagen form of Black-Scholes, which discounts
' the spot by the foreign rate and the strike by the domestic rate. calculateRawPremium hands the
' quote's own option type to ComputeBlackScholesPrice. The premium, the in-the-money probability,
' the delta and the gamma-style figure all build T and d1 the same way and fall back to fixed
' results when the inputs would break the division or the logarithm. All of them share the
' polynomial NormalCdf and NormalDensity. Other helpers merge per-account volatility caches and
' interest rates into one value, read cached depth under a lock, and export that depth as audit
' XML.
Option Strict On

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ICSharpCode.SharpZipLib
Imports System
Imports System.IO.Compression
Imports System.Xml
Imports System.Math

Namespace FxBPrices
    Partial Public Class COptionQuote
        Implements IDisposable, IOptionQuote

        ''' <summary>
        ''' When vol is zero the If is skipped and the function falls off its end, so Visual Basic
        ''' returns the Double default of 0 instead of a premium.
        ''' </summary>
        Protected Overridable Function calculateRawPremium(ByVal underlyingSpotRate As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal ir As InterestRates, ByVal daysInYear As Integer) As Double
            If vol <> 0 Then
                Return ComputeBlackScholesPrice(Me.internalOptionType, underlyingSpotRate, strike, dte, vol, ir, daysInYear)

            End If
        End Function


        ''' <summary>
        ''' Status always goes into StatusList, and it goes into ExistingStocks only when nIndex
        ''' differs from nExistingStocks.
        ''' </summary>
        Private Shared Sub AddToBothLists(ByVal StatusList As List(Of String), ByVal nIndex As Integer, ByVal ExistingStocks As List(Of String), ByVal nExistingStocks As Integer, ByVal Status As String)
            StatusList.Add(Status)
            If nIndex <> nExistingStocks Then
                ExistingStocks.Add(Status)
            End If
        End Sub

        ''' <summary>
        ''' Merges per-account volatility caches into one; each dictionary value pairs a volCache
        ''' with its weight.
        ''' </summary>
        Private Function GetSingleVolCache(ByRef accountOptionDataCacheList As Dictionary(Of Integer, KeyValuePair(Of COptionQuote.volCache, Double))) As volCache

            Dim resultCache As COptionQuote.volCache

            ' A single entry is returned as it is, without averaging or rebuilding.
            If accountOptionDataCacheList.Count = 1 Then
                Dim firstItem = accountOptionDataCacheList.First
                Dim marketCache = firstItem.Value
                resultCache = marketCache.Key

                Return resultCache

            End If

            Dim Raw As Double = 0
            Dim Trader As Double = 0
            Dim weightedTave As Double = 0


            Dim Status As genericStatus = genericStatus.Success

            ' Sums weight-scaled Raw and Trader values and the total weight. For example, Raw 10
            ' at weight 1 and Raw 20 at weight 3 give 70 over 4, which is 17.5.
            For Each item In accountOptionDataCacheList
                Dim marketCache = item.Value
                Raw += marketCache.Key.Raw * marketCache.Value
                Trader += marketCache.Key.Trader * marketCache.Value
                weightedTave += marketCache.Value

                ' Any non-success status overrides Success, and if several accounts fail, the last
                ' one iterated decides the status.
                If marketCache.Key.Status <> genericStatus.Success Then
                    Status = marketCache.Key.Status
                End If
            Next
            ' A zero total weight, which includes an empty dictionary, yields zero volatilities
            ' marked Failed rather than dividing by zero.
            If weightedTave = 0 Then
                Raw = 0
                Trader = 0
                Status = genericStatus.Failed
                Dim tmpCache = volStatusCache.CreateCache(Raw, Trader, Status, 0, 0)
                resultCache = volCache.CreateCache(tmpCache)
            Else
                Raw /= weightedTave      'weighted Average
                Trader /= weightedTave      'weighted Average

                Dim tmpCache = volStatusCache.CreateCache(Raw, Trader, Status, 0, 0)
                resultCache = volCache.CreateCache(tmpCache)
            End If
            Return resultCache
        End Function


        ''' <summary>
        ''' One account's rates are returned unchanged; otherwise the domestic and foreign rates are
        ''' each averaged without weights.
        ''' </summary>
        Private Function CombineInterestRates(ByRef accountIrList As List(Of InterestRates)) As InterestRates

            If accountIrList.Count = 1 Then
                Return accountIrList(0)
            End If

            Dim listOfDom As New List(Of Double)
            Dim listOfFor As New List(Of Double)
            Dim account As InterestRates
            For Each account In accountIrList
                listOfDom.Add(account.Domestic)
                listOfFor.Add(account.Foreign)
            Next
            ' LINQ Average throws InvalidOperationException on an empty sequence, so an empty list
            ' fails here.
            Dim value As New IRValues(listOfDom.Average(), _
                                      listOfFor.Average())

            Return New InterestRates(value)

        End Function

        ''' <summary>
        ''' Returns the first entry stored for the price type, or Nothing when the type is missing,
        ''' its list is empty or anything throws.
        ''' </summary>
        Friend Function GetCachedOptionData(ByVal priceType As PriceValueTypes) As accountOptionDataCache
            Try

                With getSortedPriceDepth
                    ' Locking on SyncRoot keeps the lookup consistent with other code that locks
                    ' the same object; returning inside SyncLock still releases the lock.
                    SyncLock .SyncRoot
                        Dim returnValue As accountOptionDataCache = Nothing

                        Dim list As accountOptionDataCacheList = Nothing
                        If .AccountDataByType.TryGetValue(priceType, list) Then
                            If list.Count > 0 Then
                                returnValue = list(0)
                            End If
                        End If
                        Return returnValue

                    End SyncLock

                End With

            Catch ex As Exception

                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Produces an XML string whose AuditDepth root holds the price type followed by one
        ''' exported node per depth entry.
        ''' </summary>
        Public Function AuditDepth(ByVal priceType As PriceValueTypes) As String
            Dim List As List(Of accountOptionDataCache) = OptionDepth(priceType)

            Dim document As New XmlDocument
            Dim mainNode As XmlNode = CreateXmlNode(document, "AuditDepth")
            document.AppendChild(mainNode)

            AppendXmlNode(mainNode, "PriceType", priceType.ToString)

            ' Each entry receives its zero-based position in the list as its audit index.
            Dim count As Integer = 0
            For Each item In List
                mainNode.AppendChild(item.exportAuditXMLNode(document, count))
                count = count + 1
            Next
            Return document.OuterXml
        End Function

        Private Function SortOptionData(ByVal priceType As PriceValueTypes, ByRef list As accountOptionDataCacheList) As accountOptionDataCacheList
            Dim number As Integer = 1
            ' Sorting a copy leaves the caller's list in its original order.
            Dim newList = New accountOptionDataCacheList
            For Each item In list
                newList.Add(item)
                number = number + 1
            Next
            ' The list is ordered by DecimalsComparer, built with the quote's RoundDecimals.
            newList.Sort(New DecimalsComparer(RoundDecimals))
            Return newList
        End Function

        ''' <summary>
        ''' The Garman-Kohlhagen premium is cp times (e^(-rf T) S N(cp d1) minus e^(-rd T) K N(cp
        ''' d2)), where cp is +1 for a call and -1 for a put.
        ''' </summary>
        Private Function ComputeBlackScholesPrice(ByVal CallPut As fxbOptionType, ByVal FXRate As Double, ByVal StrikePrice As Double, ByVal DTE As Double, ByVal Sigma As Double, ByVal iRs As InterestRates, ByVal DaysInYear As Integer) As Double

            Dim rd = iRs.Domestic ' domestic term structure of interest rates
            Dim rf = iRs.Foreign  ' foreign term structure of interest rates

            ' Any option type other than Call_ is priced as a put.
            Dim cp As Integer
            Select Case CallPut
                Case fxbOptionType.Call_
                    cp = 1
                Case Else
                    cp = -1
            End Select

            ' For example, a DTE of 90 with DaysInYear of 360 gives T = 0.25.
            Dim T = DTE / DaysInYear  ' dte in years
            Dim discountForeign = Exp(-rf * T)
            Dim discountDomestic = Exp(-rd * T)
            Dim vSqrtT = Sigma * Sqrt(T)   ' the denominators in the d1 and d2 expressions below
            Dim d1 As Double
            ' The guard keeps zero volatility, zero time and non-positive spot or strike out of
            ' the division and the Log.
            If vSqrtT * FXRate * StrikePrice > 0 Then
                d1 = (Log(FXRate / StrikePrice) + (rd - rf + Sigma * Sigma / 2.0) * T) / vSqrtT
            Else
                ' Pinning d1 at plus or minus 999 drives both N terms to 1 when vSqrtT is zero. A
                ' call then prices at e^(-rf T) S minus e^(-rd T) K, and a put at the negative of
                ' that, which is discounted intrinsic value.
                d1 = cp * 999.0
            End If
            Dim d2 = d1 - vSqrtT
            Dim nd1 = NormalCdf(cp * d1)
            Dim nd2 = NormalCdf(cp * d2)
            Dim OptionPrice = cp * (discountForeign * FXRate * nd1 - discountDomestic * StrikePrice * nd2)
            ' Floors the result at zero, which matters mainly for the discounted intrinsic case
            ' when the option is out of the money.
            If OptionPrice < 0 Then
                OptionPrice = 0
            End If

            Return OptionPrice

        End Function

        '  Function with handmade functions for cumulative and density distribution
        Private Function ComputeOptionGreek(ByVal cp As fxbOptionType, ByVal deltaTimePeriodDays As Double, ByVal nDaysInYear As Integer, ByVal iRs As InterestRates, ByVal FXRate As Double, ByVal sigma As Double, ByVal strike As Double) As Double

            Dim x As Integer
            Select Case cp
                Case fxbOptionType.Call_
                    x = 1
                Case Else
                    x = -1
            End Select

            Dim T = deltaTimePeriodDays / nDaysInYear  ' dte in years
            Dim discountForeign = Exp(-iRs.Foreign * T)
            Dim discountDomestic = Exp(-iRs.Domestic * T)
            Dim vSqrtT = sigma * Sqrt(T)   ' the denominators in the d1 and d2 expressions below

            Dim d1 As Double
            If vSqrtT * FXRate * strike > 0 Then
                d1 = (Log(FXRate / strike) + (iRs.Domestic - iRs.Foreign + sigma ^ 2 / 2.0) * T) / vSqrtT
            Else
                d1 = x * 999.0
            End If
            Dim d2 = d1 - vSqrtT
            ' N(x d2) is the risk-neutral probability that the option finishes in the money. When
            ' the guard fails and vSqrtT is zero, the result is 1.
            Return NormalCdf(x * d2)

        End Function

        ''' <summary>
        ''' Approximates the standard normal CDF with a polynomial in y = 4.3170082787 /
        ''' (4.3170082787 + |z|) times the Gaussian factor, clamped to 1 at 10 or above and 0 at -10
        ''' or below.
        ''' </summary>
        Protected Function NormalCdf(ByVal z As Double) As Double
            Dim result As Double
            Dim y As Double
            Dim poly As Double

            ' Case order matters: the ±10 clamps must come before the open-ended Is > 0 and Else
            ' branches.
            Select Case z
                Case Is >= 10
                    result = 1
                ' For positive z, poly is negative, so the result approaches 1 from below.
                Case Is > 0
                    y = 4.3170082787 / (4.3170082787 + z)
                    poly = 0.72657606 + y * -0.53070257
                    poly = -0.71070693 + y * poly
                    poly = 0.14223809 + y * poly
                    poly = -0.12741479 + y * poly
                    poly = y * poly
                    result = 1 + Exp(-(z ^ 2) / 2) * poly
                Case Is <= -10
                    result = 0
                Case Else
                    y = 4.3170082787 / (4.3170082787 - z)
                    poly = 0.72657606 + y * -0.53070257
                    poly = -0.71070693 + y * poly
                    poly = 0.14223809 + y * poly
                    poly = -0.12741479 + y * poly
                    poly = y * poly
                    ' At z = 0, y is 1 and poly is -0.50001014, so the result is about 0.5.
                    result = -Exp(-(z ^ 2) / 2) * poly
            End Select

            Return result
        End Function

        Private Function NormalDensity(ByVal z As Double) As Double
            Dim result As Double
            If Abs(z) >= 10 Then
                result = 0
            Else
                ' 0.3989423 is 1 / sqrt(2π), which makes this the standard normal density; it is
                ' treated as 0 when |z| is 10 or more.
                result = 0.3989423 * Exp(-(z ^ 2) / 2)
            End If
            Return result
        End Function

        '  Function with handmade functions for cumulative and density distribution
        Private Function ComputeOptionSensitivity(ByVal cp As fxbOptionType, ByVal underlying_spot_rate As Double, ByVal strike As Double, ByVal deltaTimePeriodDays As Double, ByVal sigma As Double, ByVal domesticInterest As Double, ByVal foreignInterest As Double, ByVal nDaysInYear As Integer) As Double

            ' Returns the Garman-Kohlhagen spot delta, x times e^(-rf T) times N(x d1), which lies
            ' between 0 and e^(-rf T) for a call and between -e^(-rf T) and 0 for a put.
            Dim x As Integer
            Select Case cp
                Case fxbOptionType.Call_
                    x = 1
                Case Else
                    x = -1
            End Select

            Dim rd = domesticInterest
            Dim rf = foreignInterest

            Dim T = deltaTimePeriodDays / nDaysInYear  ' dte in years
            Dim discountForeign = Exp(-rf * T)
            Dim vSqrtT = sigma * Sqrt(T)   ' the denominators in the d1 and d2 expressions below

            Dim d1 As Double
            If vSqrtT * underlying_spot_rate * strike > 0 Then
                d1 = (Log(underlying_spot_rate / strike) + (rd - rf + sigma * sigma / 2.0) * T) / vSqrtT
            Else
                ' Setting x to 0 makes the non-zero-sigma branch return 0 when T, spot or strike
                ' makes d1 undefined.
                x = 0
            End If

            Dim deltaRate As Double
            ' At zero volatility, delta is a step taken from the quote's own option type. For
            ' example, a call with spot 1.10 and strike 1.05 gives 1, and at the money both calls
            ' and puts give 0.
            If sigma = 0 Then
                If Me.internalOptionType = fxbOptionType.Call_ Then
                    If strike >= underlying_spot_rate Then
                        deltaRate = 0
                    Else
                        deltaRate = 1
                    End If
                Else
                    If strike > underlying_spot_rate Then
                        deltaRate = -1
                    Else
                        deltaRate = 0
                    End If
                End If
            Else
                deltaRate = x * discountForeign * NormalCdf(x * d1)
            End If

            Return deltaRate

        End Function

        '  Function with handmade functions for cumulative and density distribution
        Private Function ComputePipSizedPremium(ByVal cp As fxbOptionType, ByVal underlying_spot_rate As Double, ByVal deltaStrike As Double, ByVal deltaTimePeriodDays As Double, ByVal deltaVolatility As Double, ByVal domesticInterest As Double, ByVal foreignInterest As Double, ByVal inPips As Boolean, ByVal nDaysInYear As Integer) As Double

            ' When inPips is set, the scale is the symbol's pip size times 100; with no current
            ' symbol, pip stays 0 and the guard below makes the result 0.
            Dim pip As Double
            If inPips Then
                Dim symbol As CSymbol = GetCurrentSymbol()

                If symbol IsNot Nothing Then
                    pip = symbol.GetPipSize(False) * 100
                End If
            Else
                pip = 1
            End If

            Dim rd = domesticInterest
            Dim rf = foreignInterest

            Dim T = deltaTimePeriodDays / nDaysInYear  ' dte in years
            Dim discountForeign = Exp(-rf * T)
            Dim vSqrtT = deltaVolatility * Sqrt(T)  ' the denominators in the d1 and d2 expressions below

            Dim avg_delta As Double
            If vSqrtT * underlying_spot_rate * deltaStrike * pip > 0 Then
                Dim d1 = (Log(underlying_spot_rate / deltaStrike) + (rd - rf + deltaVolatility * deltaVolatility / 2.0) * T) / vSqrtT
                ' This is the Garman-Kohlhagen gamma, e^(-rf T) n(d1) / (S σ √T), multiplied by
                ' the pip scale.
                avg_delta = discountForeign * (NormalDensity(d1) / (underlying_spot_rate * vSqrtT))
                avg_delta *= pip
            Else
                avg_delta = 0
            End If

            Return avg_delta

        End Function

    End Class
End Namespace
