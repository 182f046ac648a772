Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' COptionQuote prices EUR/USD options from the company's spot, its volatility settings and the
''' rates (set as the quote's overrides): Garman-Kohlhagen premiums, greeks and delta strikes.
''' </summary>
Public Class OptionQuoteTests

    Private Shared ReadOnly Trade As New Date(2025, 3, 4, 15, 0, 0)
    Private Shared ReadOnly Expiry As New Date(2025, 6, 4, 14, 0, 0)
    Private Const Rd As Double = 0.05
    Private Const Rf As Double = 0.03
    Private Const Vol As Double = 0.1

    Private Shared Function Prices() As ICompanyPrices
        Dim result As ICompanyPrices = CompanyPrices("1001", "")
        AddSettings(result, Trade.Date, Tuple.Create(Expiry, Vol))
        Dim spot As New CPrices(Nothing)
        spot.PriceData(PriceValueTypes.Bid) = 1.0995
        spot.PriceData(PriceValueTypes.Ask) = 1.1005
        result.Prices = spot
        Return result
    End Function

    Private Shared Function Quote(type As fxbOptionType, Optional strike As Double = 1.12) As COptionQuote
        Dim q As New COptionQuote(Prices(), Trade)
        q.OptionType = type
        q.StrikePrice = strike
        q.ExpirationDate = Expiry.Date
        q.OverrideDomesticInterest = Rd
        q.OverrideForeignInterest = Rf
        Return q
    End Function

    Private Shared Function Mid(q As IOptionQuote) As Double
        Return q.PriceDataUnrounded(PriceValueTypes.Mid)
    End Function

    ''' <summary>The normal distribution (Abramowitz-Stegun 7.1.26, error below 2e-7).</summary>
    Private Shared Function N(x As Double) As Double
        Dim z As Double = Math.Abs(x) / Math.Sqrt(2)
        Dim t As Double = 1 / (1 + 0.3275911 * z)
        Dim erf As Double = 1 - t * (0.254829592 + t * (-0.284496736 + t * (1.421413741 + t * (-1.453152027 + t * 1.061405429)))) * Math.Exp(-z * z)
        Return 0.5 * (1 + Math.Sign(x) * erf)
    End Function

    Private Shared Function GarmanKohlhagen(cp As Integer, s As Double, k As Double, t As Double) As Double
        Dim d1 As Double = (Math.Log(s / k) + (Rd - Rf + Vol * Vol / 2) * t) / (Vol * Math.Sqrt(t))
        Dim d2 As Double = d1 - Vol * Math.Sqrt(t)
        Return cp * (s * Math.Exp(-Rf * t) * N(cp * d1) - k * Math.Exp(-Rd * t) * N(cp * d2))
    End Function

    Private Shared Sub Near(expected As Double, actual As Double, tolerance As Double)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    <Fact>
    Public Sub Call_and_put_agree_with_the_closed_form_and_put_call_parity_holds()
        Dim callQuote As COptionQuote = Quote(fxbOptionType.Call_)
        Dim putQuote As COptionQuote = Quote(fxbOptionType.Put)
        Dim t As Double = CType(callQuote, IOptionQuote).DaysToExpire / 365
        Assert.Equal(Expiry, callQuote.ExpirationDate)
        Assert.Equal(91.95833, CType(callQuote, IOptionQuote).DaysToExpire, 5)
        Assert.Equal(GarmanKohlhagen(1, 1.1, 1.12, t), Mid(callQuote), 4)
        Assert.Equal(Vol, callQuote.VolatilityUsed(PriceValueTypes.Mid), 9)
        Assert.Equal(GarmanKohlhagen(-1, 1.1, 1.12, t), Mid(putQuote), 4)
        Assert.Equal(1.1 * Math.Exp(-Rf * t) - 1.12 * Math.Exp(-Rd * t), Mid(callQuote) - Mid(putQuote), 4)
        ' The forward of the simple-interest rates, on 360 days.
        Assert.Equal(1.1 * (1 + Rd * t * 365 / 360) / (1 + Rf * t * 365 / 360), CType(callQuote, IOptionQuote).ForwardRate(PriceValueTypes.Mid), 9)
        ' Bid and ask come from the spot bid and ask, whichever gives the lower and the higher premium.
        For Each q As COptionQuote In {callQuote, putQuote}
            Assert.True(q.Price_(PriceValueTypes.Bid, False, True) < Mid(q) AndAlso Mid(q) < q.Price_(PriceValueTypes.Ask, False, True))
        Next
    End Sub

    <Fact>
    Public Sub Greeks_have_their_signs_and_match_finite_differences()
        Dim q As COptionQuote = Quote(fxbOptionType.Call_)
        Dim delta As Double = q.GreekData(GreekValueTypes.Delta)
        Dim gamma As Double = q.GreekData(GreekValueTypes.Gamma)
        Dim vega As Double = q.GreekData(GreekValueTypes.Vega)
        Dim theta As Double = q.GreekData(GreekValueTypes.Theta)
        Assert.True(delta > 0 AndAlso gamma > 0 AndAlso vega > 0 AndAlso theta < 0)
        Assert.True(Quote(fxbOptionType.Put).GreekData(GreekValueTypes.Delta) < 0)

        Dim h As Double = 0.01
        q.OverrideUnderlyingValue = 1.1 + h
        Dim up As Double = Mid(q)
        Dim deltaUp As Double = q.GreekData(GreekValueTypes.Delta)
        q.OverrideUnderlyingValue = 1.1 - h
        Dim down As Double = Mid(q)
        Dim deltaDown As Double = q.GreekData(GreekValueTypes.Delta)
        q.OverrideUnderlyingValue = Nothing
        Near(delta, (up - down) / (2 * h), 0.001)
        Near(gamma, (deltaUp - deltaDown) / (2 * h), 0.05)

        q.OverrideVolatility = Vol + 0.01
        up = Mid(q)
        q.OverrideVolatility = Vol - 0.01
        down = Mid(q)
        q.OverrideVolatility = Nothing
        Near(vega, (up - down) / 2, 0.00002)

        q.OverrideDateOfOption = Trade.AddHours(12)
        up = Mid(q)
        q.OverrideDateOfOption = Trade.AddHours(-12)
        down = Mid(q)
        Near(theta, up - down, 0.000002)
    End Sub

    <Fact>
    Public Sub Without_settings_the_price_is_bad_and_follows_NoDataBehavior()
        Dim q As New COptionQuote(CompanyPrices("1001", ""), Trade)
        q.StrikePrice = 1.12
        q.ExpirationDate = Expiry.Date
        Assert.Equal(PriceDataStatus.bad, CType(q, IOptionQuote).Status())
        Assert.Equal(0.0, CType(q, IOptionQuote).GreekDataRaw(GreekValueTypes.Strike, PriceValueTypes.Ask))
        q.NoDataBehavior = NoDataHandlingMode.returnMinValue
        Assert.Equal(Double.MinValue, Mid(q))
        q.NoDataBehavior = NoDataHandlingMode.throwException
        Assert.Throws(Of Exception)(Function() Mid(q))
    End Sub

    <Theory>
    <InlineData(0.25)>
    <InlineData(-0.25)>
    Public Sub SetStrikeFromDelta_finds_the_strike_of_that_delta(delta As Double)
        Dim q As COptionQuote = Quote(fxbOptionType.Call_)
        q.SetStrikeFromDelta(delta)
        Dim strike As Double = q.StrikePrice
        Assert.True(If(delta > 0, strike > 1.1, strike < 1.1))

        Dim check As COptionQuote = Quote(If(delta > 0, fxbOptionType.Call_, fxbOptionType.Put), strike)
        Assert.Equal(delta, check.GreekData(GreekValueTypes.Delta), 4)
    End Sub

End Class
