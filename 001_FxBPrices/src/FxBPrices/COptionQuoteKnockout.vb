Imports FxBPricesInterfaces

Namespace FxBPrices

    ''' <summary>
    ''' An option that ends worthless once the spot touches the barrier: down-and-out when the
    ''' barrier is below the spot, up-and-out when above (Reiner-Rubinstein, no rebate). A barrier
    ''' of 0 prices the plain option.
    ''' </summary>
    Public Class COptionQuoteKnockout
        Inherits COptionQuote

        Private ReadOnly _barrier As Double

        Public Sub New(ByRef prices As ICompanyPrices, ByVal valueDate As Date?, ByVal barrier As Double)
            MyBase.New(prices, valueDate)
            _barrier = barrier
        End Sub

        Protected Overrides Function calculateRawPremium(ByVal underlyingSpotRate As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal ir As InterestRates, ByVal daysInYear As Integer) As Double
            Dim s As Double = underlyingSpotRate
            Dim h As Double = _barrier
            Dim t As Double = dte / daysInYear
            If h <= 0 OrElse vol <= 0 OrElse t <= 0 OrElse s <= 0 OrElse strike <= 0 Then Return MyBase.calculateRawPremium(s, strike, dte, vol, ir, daysInYear)
            Dim down As Boolean = h < s
            If s = h Then Return 0
            Dim phi As Integer = If(internalOptionType = fxbOptionType.Call_, 1, -1)
            Dim eta As Integer = If(down, 1, -1)
            Dim vSqrtT As Double = vol * Math.Sqrt(t)
            Dim mu As Double = (ir.Domestic - ir.Foreign - vol * vol / 2) / (vol * vol)
            Dim carry As Double = Math.Exp(-ir.Foreign * t)
            Dim discount As Double = Math.Exp(-ir.Domestic * t)
            Dim x1 As Double = Math.Log(s / strike) / vSqrtT + (1 + mu) * vSqrtT
            Dim x2 As Double = Math.Log(s / h) / vSqrtT + (1 + mu) * vSqrtT
            Dim y1 As Double = Math.Log(h * h / (s * strike)) / vSqrtT + (1 + mu) * vSqrtT
            Dim y2 As Double = Math.Log(h / s) / vSqrtT + (1 + mu) * vSqrtT
            Dim reflect As Double = Math.Pow(h / s, 2 * mu)
            Dim a As Double = phi * s * carry * NormalCdf(phi * x1) - phi * strike * discount * NormalCdf(phi * x1 - phi * vSqrtT)
            Dim b As Double = phi * s * carry * NormalCdf(phi * x2) - phi * strike * discount * NormalCdf(phi * x2 - phi * vSqrtT)
            Dim c As Double = phi * s * carry * reflect * (h / s) * (h / s) * NormalCdf(eta * y1) - phi * strike * discount * reflect * NormalCdf(eta * y1 - eta * vSqrtT)
            Dim d As Double = phi * s * carry * reflect * (h / s) * (h / s) * NormalCdf(eta * y2) - phi * strike * discount * reflect * NormalCdf(eta * y2 - eta * vSqrtT)
            Dim premium As Double
            If phi = 1 AndAlso down Then
                premium = If(strike > h, a - c, b - d)
            ElseIf phi = 1 Then
                premium = If(strike > h, 0, a - b + c - d)
            ElseIf down Then
                premium = If(strike > h, a - b + c - d, 0)
            Else
                premium = If(strike > h, b - d, a - c)
            End If
            Return Math.Max(0, premium)
        End Function

    End Class

End Namespace
