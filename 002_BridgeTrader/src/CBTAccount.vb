' Computes the margin requirement for one account's open positions in a single product and
' publishes how it was reached. CalculateSpanMargin takes the account number and product from the
' first position, builds a quantity summary, and reads the margin setting and calculation style
' from the remote configuration. In SPAN style it revalues each position across sixteen underlying
' and volatility scenarios. It caches each position's base pricing data and each per-scenario
' result, then takes the worst short-option scenario total as the requirement. In NFA style it
' applies a flat rate to spot and short-option exposure and adds the short premium. Unless the
' list is empty, the filled MarginScenarioDataRowCollection goes to OnMarginCalculated before the
' amount is returned.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Synchronizer

Partial Public Class CBTAccount
    Implements IBTAccount


    ''' <summary>
    ''' Returns the margin as a non-negative amount. s is passed into the scenario collection, bm
    ''' supplies the settings, symbol and pricing source for option quotes, and bt is the current
    ''' underlying value used as the centre of every scenario.
    ''' </summary>
    Private Function CalculateSpanMargin(ByVal s As String, _
ByRef [as] As IEnumerable(Of IBTOpenPosition), _
ByRef bm As ICompanyPrices, _
ByVal bt As Double _
) As Double
        'Only call this if we have something in the open positions list

        Dim useAccountMargin As Boolean = True
        ' Stays 0 for an empty list and for any calculation style other than SPAN or NFA.
        Dim mrp As Double = 0

        'Step 1 BEGIN - Initial checks
        If [as] Is Nothing OrElse [as].Count <= 0 Then Return mrp

        ' The account and product are read from the first position only; the rest of the list is
        ' treated as belonging to the same account and product.
        Dim p As IBTPosition = [as](0)
        Dim AcctNumber As Integer
        Dim psym As String

        ' A zero account number, an empty product or a failed conversion all surface as one
        ' wrapped exception, so callers see a single error type for bad input.
        Try
            AcctNumber = CInt(p.AccountNumber)
            psym = p.Product
            If AcctNumber = 0 Then Throw New Exception("Invalid product or account number supplied")
            If psym.Length = 0 Then Throw New Exception("Invalid product supplied")
        Catch ex As Exception
            Throw New Exception("Could not parse or get values from IBTOpenPosition", ex)
        End Try
        'Step 1 END - Initial checks

        'Step 2 BEGIN - Calc total account spot & option quantities
        Dim AcctSummary As PositionsSummary = BuildPositionsSummary([as], psym)
        'Step 2 END - Calc total account spot & option quantities

        Dim marginBase As Double = 0
        Dim defaultMargin As Double
        Dim margin As Double

        If useAccountMargin Then
            defaultMargin = bm.Settings.GetSAMData(SAMDataValues.DefaultMarginPercentSpot)
            ' The per-account "Margin%" setting is read for every account.
            ' The default spot percent applies when it is not set.
            margin = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AcctNumber, psym, "Margin%", "", defaultMargin)
        Else
            Try
                margin = bm.Settings.GetSAMData(SAMDataValues.DefaultMarginPercentOption)
            Catch ex As Exception
                Throw New Exception("Error in calculating margin", ex)
            End Try
        End If

        ' A missing setting reads as 0 and is cast straight to MarginCalcStyle.
        Dim mgnCalcStyle As MarginCalcStyle = CType(m_btl.RemotingClient.Configuration.GetConfigurationInt(AcctNumber, psym, "Margin Calc Style", "", 0), MarginCalcStyle)

        Dim ms As New MarginScenarioDataRowCollection(s, AcctNumber, bm.Symbol, mgnCalcStyle, #9/9/9999#)
        Dim underlyingValue As Double = bt
        Dim UseFixedMargin As Boolean = True

        ' Values up to 50 are percentages: 5 becomes 0.05 of notional. Larger values are a fixed
        ' amount per lot, such as 1000, and are converted per position further down.
        If margin <= 50 Then
            UseFixedMargin = False
            margin /= 100
        End If

        marginBase = margin

        ' SPAN revalues every position under each scenario and keeps the worst short-option total.
        If mgnCalcStyle = MarginCalcStyle.SPAN Then

            ' An account with no short options and no open spot cannot lose more than the premium
            ' already paid, so its SPAN margin is zeroed after the scenarios.
            Dim onlyLongOptions As Boolean = True
            If AcctSummary.OptionShortQty > 0 OrElse AcctSummary.OpenSpotQty > 0 Then
                onlyLongOptions = False
            End If

            ' Double.MinValue marks "not configured", which makes the quote's own implied
            ' volatility be used instead.
            Dim overrideVolatility As Double = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AcctNumber, psym, "Override Volatility", "", Double.MinValue)
            Dim minVolatility As Double = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AcctNumber, psym, "MinOptionVolatility", "", 10)
            ' The configured scan percent becomes a fraction, for example 25 becomes 0.25.
            Dim volScanFactor As Double = GetVolatilityScanPercent(AcctNumber, psym) / 100

            ' spandata holds each position's base pricing, built on its first scenario and reused
            ' by the other fifteen; margspan caches results by position and scenario.
            Dim spandata As New Dictionary(Of IBTPosition, SpanPositionData)
            Dim margspan As New ScenarioResultCache

            Dim fx As Double
            Dim scenarioTotal As Double
            Dim ScenarioData As MarginScenarioDataRow
            Dim mm As SpanPositionData
            Dim result As Double?
            Dim vol As Double
            Dim basePos As IBTOpenPosition
            Dim closingLength As Long
            Dim basePrice As Double
            Dim forwardRate As Double
            Dim IV As Double
            Dim dri As Double
            Dim frr As Double
            Dim pt As PriceValueTypes
            Dim op As CBTOpenPosition
            Dim cp As IOptionQuote
            Dim ks As FxBPrices.COptionQuote.accountOptionDataCacheList
            Dim accountDataSingle As FxBPrices.COptionQuote.accountOptionDataCache
            Dim itm As Double
            Dim scenarioUnderlying As Double
            Dim scenarioVol As Double
            Dim scenarioPrice As Double

            ' Scenarios 1 to 14 step the underlying from -1 to +1 range in thirds, in pairs that
            ' differ only in the direction of the volatility shift; 15 and 16 are extreme moves of
            ' plus and minus two ranges.
            For Scenario As Integer = 1 To 16

                fx = 0
                Select Case Scenario
                    Case 1, 2 : fx = -1
                    Case 3, 4 : fx = -2 / 3
                    Case 5, 6 : fx = -1 / 3
                    Case 7, 8 : fx = 0
                    Case 9, 10 : fx = 1 / 3
                    Case 11, 12 : fx = 2 / 3
                    Case 13, 14 : fx = 1
                    Case 15 : fx = 2
                    Case 16 : fx = -2
                End Select

                For Each openPos As IBTOpenPosition In [as]
                    Dim p1 As IBTPosition = openPos

                    If UseFixedMargin Then
                        ' Converts a fixed per-lot amount into a fraction of notional for this
                        ' position, e.g. 1000 / (1.25 * 1 * 100000) = 0.008.
                        margin = marginBase / (underlyingValue * AcctSummary.LastExchangeRate * p1.ContractSize)
                    End If

                    ScenarioData = ms.NewSPANRow(Scenario, p1)
                    ScenarioData.RangeMultiplier = fx
                    ScenarioData.UseFixedMargin = UseFixedMargin
                    ScenarioData.MarginPercent = margin
                    ScenarioData.UnderlyingBasis = underlyingValue

                    ' Base pricing is built once per position, on scenario 1, and reused
                    ' afterwards.
                    If spandata.ContainsKey(p1) Then
                        mm = spandata(p1)
                    Else
                        vol = 0

                        ' Closing positions are valued against the position they close, over the
                        ' quantity that remains open; a close larger than the original gives 0.
                        If p1.isOpen Then
                            closingLength = p1.Quantity
                            basePos = openPos
                        Else
                            basePos = CType(p1, CBTPosition).PositionBeingClosed
                            closingLength = basePos.Quantity - p1.Quantity
                            If closingLength < 0 Then closingLength = 0
                        End If

                        mm = New SpanPositionData

                        ' Because And binds tighter than Or, this is spot, or, under fixed margin,
                        ' an open sell or closing buy. Those skip option pricing, and a non-spot
                        ' one keeps base price 0.
                        If p1.isSpot Or (p1.isOpen And p1.isSell Or p1.isClose And p1.isBuy) And UseFixedMargin Then
                            If p1.isSpot Then basePrice = underlyingValue Else basePrice = 0
                            vol = 0
                        Else
                            forwardRate = 0
                            IV = 0
                            dri = 0
                            frr = 0

                            ' Shorts read market data from the ask side and longs from the bid
                            ' side.
                            If basePos.isSell Then
                                pt = PriceValueTypes.pvAsk
                            Else
                                pt = PriceValueTypes.pvBid
                            End If

                            op = CType(basePos, CBTOpenPosition)
                            cp = op.OptionQuote

                            ' A fresh quote is built from bm so that overriding its inputs below
                            ' does not touch the live quote held by the position.
                            If op.Strategy = OptionStrategies.KnockOut Then
                                mm.Quote = New FxBPrices.COptionQuoteKnockout(bm, Nothing, op.Barrier)
                            Else
                                mm.Quote = New FxBPrices.COptionQuote(bm, Nothing)
                            End If

                            mm.Strategy = op.Strategy
                            mm.Quote.OptionType = cp.OptionType
                            mm.Quote.ExpirationDate = cp.ExpirationDate
                            mm.Quote.StrikePrice = cp.StrikePrice
                            mm.Quote.CalculateAllPriceTypes = False

                            ' Forward rate, implied volatility and interest rates are pulled only
                            ' for vanilla options; the rates come from the first entry of the
                            ' option depth list.
                            Try
                                basePrice = cp.PriceData(PriceValueTypes.pvMid)
                                CType(mm.Quote, FxBPrices.COptionQuote).OverrideDateOfOption = cp.DateOfOption

                                If op.Strategy = OptionStrategies.Vanilla Then
                                    forwardRate = cp.ForwardRate(pt)
                                    IV = CType(cp, FxBPrices.COptionQuote).VolatilityUsed(pt)
                                    ks = CType(cp, FxBPrices.COptionQuote).OptionDepth(pt)
                                    If ks IsNot Nothing Then
                                        If ks.Count > 0 Then
                                            accountDataSingle = ks(0)
                                            If accountDataSingle IsNot Nothing Then
                                                dri = accountDataSingle.interestRates.Domestic
                                                frr = accountDataSingle.interestRates.Foreign
                                            End If
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' A pricing failure is recorded on the scenario row and logged
                                ' rather than thrown, so the rest of the account is still
                                ' margined.
                                Dim msg As String
                                Try
                                    Dim st As PriceDataStatus = cp.Status()
                                    msg = st.ToString
                                Catch ex1 As Exception
                                    msg = "Error: " & ex1.ToString
                                End Try
                                Dim b As String = "ERROR calculating " & msg & " use Trade Web Off"
                                ScenarioData.Exception = New Exception(b, ex)
                                CType(m_btl, CBridgeTrader).LogMessage(b, ex, ElsymLogger.LogLevel.HIGH)
                            End Try

                            ' The later override steps run only when pricing succeeded.
                            If ScenarioData.Exception Is Nothing Then
                                If op.Strategy = OptionStrategies.Vanilla Then
                                    vol = overrideVolatility
                                    ' A configured override is in percent, so 12 becomes 0.12; the
                                    ' implied volatility from the quote is already a fraction.
                                    If vol <= Double.MinValue Then
                                        vol = IV
                                    Else
                                        vol /= 100
                                    End If

                                    itm = Math.Min(Math.Max(cp.DaysToExpire, 7), 90)
                                    ' Days to expiry are clamped to 7..90. With 30 days, a scan
                                    ' factor of 0.25 and volatility 0.10 the shift is sqrt(1) *
                                    ' 0.25 * 0.10 = 0.025; at 3 days the clamp gives sqrt(30/7),
                                    ' about 2.07 times that.
                                    mm.VolatilityShift = Math.Sqrt(30 / itm) * volScanFactor * Math.Max(vol, minVolatility / 100)
                                End If

                                CType(mm.Quote, FxBPrices.COptionQuote).OverrideUnderlyingValue = underlyingValue
                                CType(mm.Quote, FxBPrices.COptionQuote).OverrideDomesticInterest = dri
                                CType(mm.Quote, FxBPrices.COptionQuote).OverrideForeignInterest = frr
                                CType(mm.Quote, FxBPrices.COptionQuote).OverrideForwardRate = forwardRate
                                CType(mm.Quote, FxBPrices.COptionQuote).OverrideVolatility = vol
                                ' The base price is re-priced by the model with the same overrides
                                ' the scenarios use, so price moves compare model against model
                                ' rather than against the market mid.
                                basePrice = mm.Quote.PriceData(PriceValueTypes.pvMid)
                            End If
                        End If

                        mm.BaseVolatility = vol
                        ' Both base and scenario prices are rounded to 6 places so tiny model
                        ' noise does not show up as P/L.
                        mm.BasePrice = modBridgeTraderHelper.Round(basePrice, 6)
                        mm.ClosingQty = closingLength
                        mm.Position = basePos
                        mm.DomesticInterest = dri
                        mm.ForeignInterest = frr
                        spandata.Add(p1, mm)
                    End If

                    ' The cached value is used when present; otherwise the scenario is priced,
                    ' stored and written to a row.
                    result = margspan(p1, Scenario)

                    If Not result.HasValue Then
                        scenarioUnderlying = underlyingValue * margin
                        ' With underlying 1.2, margin 0.05 and fx -1/3 the scenario underlying is
                        ' 1.2 - 1.2 * 0.05 / 3 = 1.18.
                        scenarioUnderlying = modBridgeTraderHelper.Round(underlyingValue + scenarioUnderlying * fx, 12)

                        scenarioVol = mm.BaseVolatility
                        ' Odd scenarios raise volatility and even ones lower it; the extreme
                        ' scenarios 15 and 16 keep the base volatility.
                        If mm.Strategy = OptionStrategies.Vanilla AndAlso p1.isOption AndAlso Scenario < 15 Then
                            If Scenario Mod 2 = 1 Then
                                scenarioVol += mm.VolatilityShift
                            Else
                                scenarioVol -= mm.VolatilityShift
                            End If
                            ' Volatility is kept above zero so the option model still gets a
                            ' usable input.
                            If Not scenarioVol > 0 Then scenarioVol = 0.00001
                        End If

                        If p1.isSpot Then
                            scenarioPrice = scenarioUnderlying
                        ElseIf mm.Quote Is Nothing Then
                            scenarioPrice = mm.BasePrice
                        Else
                            CType(mm.Quote, FxBPrices.COptionQuote).OverrideUnderlyingValue = scenarioUnderlying
                            ' The forward is set equal to the shifted underlying, so the scenario
                            ' moves spot and forward together.
                            CType(mm.Quote, FxBPrices.COptionQuote).OverrideForwardRate = scenarioUnderlying
                            CType(mm.Quote, FxBPrices.COptionQuote).OverrideVolatility = scenarioVol
                            scenarioPrice = mm.Quote.PriceData(PriceValueTypes.pvMid)
                        End If
                        scenarioPrice = modBridgeTraderHelper.Round(scenarioPrice, 6)

                        ' The position's default indexer converts the price move, exchange rate
                        ' and open quantity into this scenario's profit or loss.
                        result = CType(mm.Position, CBTOpenPosition)(CType(mm.Position, CBTPosition).GetPriceMove(mm.BasePrice, scenarioPrice), AcctSummary.LastExchangeRate, mm.ClosingQty)
                        ' Extreme-move results count at 35 percent of their value.
                        If Scenario = 15 Or Scenario = 16 Then
                            result = result * 0.35
                        End If
                        margspan(p1, Scenario) = result

                        ScenarioData.DomesticInterest = mm.DomesticInterest
                        ScenarioData.ForeignInterest = mm.ForeignInterest
                        ScenarioData.BaseVolatility = mm.BaseVolatility
                        ScenarioData.RangeValue = scenarioUnderlying
                        ScenarioData.ScenarioVolatility = scenarioVol
                        ScenarioData.OrderProfitLoss = result.GetValueOrDefault()

                        ' Long options also record their own impact on the row; both branches add
                        ' the row to the collection.
                        If p1.Strike > 0 AndAlso p1.isBuy Then
                            ScenarioData.OrderLongOptionImpact = result.GetValueOrDefault()
                            ms.AddScenarioRow(ScenarioData)
                        Else
                            ms.AddScenarioRow(ScenarioData)
                        End If
                    End If
                Next

                ' The lowest, most negative total over the sixteen scenarios becomes the margin
                ' value; index 0 means no scenario has been recorded yet.
                scenarioTotal = ms.GetScenarioShortOptionMargin(Scenario)
                If ms.LowestScenarioIndex = 0 Or ms.MarginValue > scenarioTotal Then
                    ms.MarginValue = scenarioTotal
                    ms.LowestScenarioIndex = Scenario
                End If

            Next

            If onlyLongOptions Then ms.MarginValue = 0

            ' Gains are capped at 0, so a position set that profits in every scenario needs no
            ' margin.
            Dim lowestValue As Double = Math.Min(0, ms.MarginValue)
            Dim container = OpenPositionsContainer
            Dim currency As String
            If container IsNot Nothing Then
                currency = container.AccountCurrency
            Else
                currency = m_btl.BaseCurrency
            End If
            ' The amount is rounded to the decimals of the account currency, or of the base
            ' currency when there is no positions container.
            mrp = modBridgeTraderHelper.Round(lowestValue, CType(m_btl, CBridgeTrader).GetCurrencyDecimals(currency))

            If mrp > 0 Then mrp = 0
            ' The worst loss is returned as a positive requirement, e.g. -1234.5 becomes 1234.5.
            mrp *= -1

        ElseIf mgnCalcStyle = MarginCalcStyle.NFA Then

            Dim fixedMargin As Double
            Dim marginPct As Double

            If UseFixedMargin Then
                fixedMargin = margin
                ' Fixed style charges the per-lot amount on spot plus short option lots, and the
                ' percent shown on the row is that charge divided by their notional value.
                mrp = fixedMargin * (AcctSummary.OpenSpotQty + AcctSummary.OptionShortQty)
                marginPct = (AcctSummary.OpenSpotQty + AcctSummary.OptionShortQty) * fixedMargin / ((AcctSummary.OpenSpotQtyTotal + AcctSummary.OptionShortQtyTotal) * AcctSummary.LastExchangeRate * underlyingValue)
            Else
                ' Percent style charges total quantity times underlying times exchange rate times
                ' rate, e.g. 100000 * 1.2 * 1 * 0.02 = 2400.
                mrp = (AcctSummary.OpenSpotQtyTotal + AcctSummary.OptionShortQtyTotal) * underlyingValue * AcctSummary.LastExchangeRate * margin
                marginPct = margin
            End If

            ' The short-option premium is added on top in both NFA styles.
            mrp += AcctSummary.OptionShortPremiumPaid

            Dim nfaRow As MarginScenarioDataRow = ms.NewNFARow()
            With nfaRow
                .UnderlyingBasis = underlyingValue
                .MarginPercent = marginPct
                If UseFixedMargin Then
                    .SpotAndShortOptionLots = AcctSummary.OpenSpotQty + AcctSummary.OptionShortQty
                Else
                    ' Lots are reported only in fixed style, since percent style does not use
                    ' them.
                    .SpotAndShortOptionLots = 0
                End If
                .SpotAndShortOptionQty = AcctSummary.OpenSpotQtyTotal + AcctSummary.OptionShortQtyTotal
                .ExchangeRate = AcctSummary.LastExchangeRate
                .ShortOptionPremium = AcctSummary.OptionShortPremiumPaid
                .UseFixedMargin = UseFixedMargin
            End With
            ms.MarginValue = mrp
            ms.AddScenarioRow(nfaRow)

        End If

        ' Listeners receive the full scenario breakdown before the amount is returned.
        OnMarginCalculated(ms)

        Return mrp
    End Function

End Class ' BTAccount
