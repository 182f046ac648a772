Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>Prices as the screens show them: each with its symbol's decimals, from the pricing server's symbols.</summary>
Public Class FormatTests

    <Fact>
    Public Sub FormatPriceGivesTheSymbolsDecimals()
        Models.Application.ApplicationModel.SymbolsCompany = New CSymbolCollection({
            New CSymbol(New SymbolRecord With {.Symbol = "EURUSD", .SymbolLongName = "EUR/USD", .CCY1 = "EUR", .CCY2 = "USD", .DecimalPlaces = 5}),
            New CSymbol(New SymbolRecord With {.Symbol = "USDJPY", .SymbolLongName = "USD/JPY", .CCY1 = "USD", .CCY2 = "JPY", .DecimalPlaces = 3})})

        Assert.Equal("1.08457", ProTrader.Utilities.Format.FormatPrice(1.084567, "EURUSD", False))
        Assert.Equal("1,234.500", ProTrader.Utilities.Format.FormatPrice(1234.5, "USD/JPY", True))
        Assert.Equal("1234.500", ProTrader.Utilities.Format.FormatPrice(1234.5, "USDJPY", False))
    End Sub

End Class
