Imports FxBPrices
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports Xunit

''' <summary>The application's alert manager announces a price alert when the price it waits for crosses its level.</summary>
Public Class PTPriceAlertTests

    Private Shared Function Prices(bid As Double, ask As Double) As ICompanyPrices
        Dim result As ICompanyPrices = CompanyPrices("1001", "")
        Dim record As New PriceRecord With {.Symbol = "EURUSD"}
        record.Values(PriceValueTypes.Bid) = bid
        record.Values(PriceValueTypes.Ask) = ask
        result.Prices = New CPrices(record)
        Return result
    End Function

    <Fact>
    Public Sub A_buy_alert_is_announced_once_when_the_offer_falls_to_its_level_and_not_before()
        Dim manager As PTPriceAlertManager = New PTApplication().priceAlertMger
        Dim alert As New PTPriceAlert With {.productShortName = "EURUSD", .isCash = True, .isBuy = True, .price = 1.095, .askWhenCreated = 1.1005, .bidWhenCreated = 1.0995}
        ' Made below its level, this one waits for the offer to rise.
        Dim rising As New PTPriceAlert With {.productShortName = "EURUSD", .isCash = True, .isBuy = True, .price = 1.102, .askWhenCreated = 1.1005}
        Dim announced As New List(Of PTPriceAlert)
        AddHandler manager.OnPriceAlert, Sub(a) announced.Add(a)
        manager.Update({alert, rising})

        manager.Check(Prices(1.0945, 1.0951))
        Assert.Empty(announced)

        manager.Check(Prices(1.0944, 1.095))
        manager.Check(Prices(1.0935, 1.094))
        Assert.Equal({alert}, announced)
        Assert.True(alert.popupShown)
    End Sub

End Class
