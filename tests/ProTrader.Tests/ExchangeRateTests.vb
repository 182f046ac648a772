Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' CExchangeRate finds a rate from the bids the pricing link gives for EUR-XTS and XTS-JPY:
''' directly, inverted, across both pairs, and at a past time.
''' </summary>
Public Class ExchangeRateTests

    Private Shared ReadOnly EurXts As String = "EUR" & CExchangeRate.CExchangeRate_Base & "XTS"
    Private Shared ReadOnly XtsJpy As String = "XTS" & CExchangeRate.CExchangeRate_Base & "JPY"

    ''' <summary>Current bids 2 and 80; an hour ago EUR-XTS was at 1.9.</summary>
    Private Class Rates
        Implements IExchangeRate

        Public ReadOnly Asked As New List(Of String)

        Public Function ServerDateTime() As Date Implements IExchangeRate.ServerDateTime
            Return Date.UtcNow
        End Function

        Public Function Symbols() As ISymbolCollection Implements IExchangeRate.Symbols
            Return New CSymbolCollection({EurXts, XtsJpy}.Select(Function(s) CType(New CSymbol(New SymbolRecord With {.Symbol = s, .SymbolLongName = s}), ISymbol)))
        End Function

        Public Function GetCurrentPrice(Symbol As String) As IPrices Implements IExchangeRate.GetCurrentPrice
            Asked.Add("current " & Symbol)
            Return Bid(If(Symbol = EurXts, 2, 80))
        End Function

        Public Function GetHistoricPrice(Symbol As String, PriceDate As Date) As IPrices Implements IExchangeRate.GetHistoricPrice
            Asked.Add("historic " & Symbol)
            Return Bid(If(Symbol = EurXts, 1.9, 80))
        End Function

        Private Shared Function Bid(value As Double) As IPrices
            Dim result As New CPrices(Nothing)
            result.PriceData(PriceValueTypes.Bid) = value
            Return result
        End Function

        Public Sub Log(Message As String) Implements IExchangeRate.Log
        End Sub
    End Class

    <Theory>
    <InlineData("EUR", "XTS", 2.0)>
    <InlineData("XTS", "EUR", 0.5)>
    <InlineData("EUR", "JPY", 160.0)>
    <InlineData("JPY", "EUR", 0.00625)>
    <InlineData("EUR", "EUR", 1.0)>
    Public Sub Direct_inverse_and_cross_rates(from As String, toCurrency As String, rate As Double)
        Dim rates As New Rates
        Assert.Equal(rate, New CExchangeRate().GetExchangeRate(from, toCurrency, Date.UtcNow, rates).PriceData(PriceValueTypes.Bid), 9)
    End Sub

    <Fact>
    Public Sub A_past_time_takes_the_historic_price()
        Dim rates As New Rates
        Dim exchange As New CExchangeRate

        Assert.Equal(1.9, exchange.GetExchangeRate("EUR", "XTS", Date.UtcNow.AddHours(-1), rates).PriceData(PriceValueTypes.Bid))
        Assert.Equal(2, exchange.GetExchangeRate("EUR", "XTS", Date.UtcNow, rates).PriceData(PriceValueTypes.Bid))
        Assert.Equal({"historic " & EurXts, "current " & EurXts}, rates.Asked)
    End Sub

End Class
