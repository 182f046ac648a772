Imports FxBPricesInterfaces

''' <summary>
''' The screens' reading of the company prices: spot now. In the root namespace: the files reach it
''' unqualified (one imports it as ProTrader.FxBPrices, a namespace that would hide 001's FxBPrices).
''' </summary>
Public NotInheritable Class PricesDataProvider

    Private Sub New()
    End Sub

    ''' <summary>A symbol's bid and ask.</summary>
    Public Class SpotPrice
        Public Bid As Double
        Public Ask As Double
    End Class

    ''' <summary>The spot bid and ask of the company prices as the pricing server last gave them.</summary>
    Public Shared Function GetUpdatedSpotPrice(ByVal companyPrice As ICompanyPrices) As SpotPrice
        Dim prices As IPrices = companyPrice.Prices
        Return New SpotPrice With {.Bid = prices.PriceData(PriceValueTypes.Bid), .Ask = prices.PriceData(PriceValueTypes.Ask)}
    End Function

End Class
