Imports BridgeTraderInterfaces
Imports FxBPrices
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports Xunit

''' <summary>
''' The program's trading objects against the stand-in trading server (stubs/TradingServer), logged
''' in through PTApplication in the client's application domain: orders placed from a ticket's
''' inputs (PTOrder: one the trading settings refuse) and the option quotes of a tenor (PTOptionQuoteRow).
''' </summary>
Public Class PTOrderQuotesReportsTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private Const Eur As String = "EUR" & CExchangeRate.CExchangeRate_Base & "USD"
    Private ReadOnly _program As Program

    Public Sub New(standIn As TradingServerTests.StandIn)
        _program = standIn.InClientDomain(Of Program)()
        _program.Login()
    End Sub

    ''' <summary>The program's side, in the client's application domain.</summary>
    Public Class Program
        Inherits MarshalByRefObject

        Private _app As PTApplication

        Public Sub Login()
            _app = New PTApplication
            _app.Login("trader", "trader1")
        End Sub

        ''' <summary>A synchronous spot buy of the quantity: the result's code and its text from the program's table.</summary>
        Public Function BuyRefused(quantity As Integer) As Object()
            Dim order As New PTOrder(_app)
            order.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.MARKET, BridgeTraderTimeInForce.Day, Eur, 1.1, quantity, 1001,
                            0, BridgeTraderOptionType.NotOption, DateSerial(1990, 1, 1), -1, New PTOrder.extraDataParams(PTOrder.orderMethods.single_click), HedgeType.None, False)
            Dim code As Integer = DirectCast(order.mOrderResults(0), IOrderResult).SuccessCode
            Dim strings As New ProTrader.Strings.PTStrings(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings"), "en")
            Return {code, PTOrder.ResultToString(CType(code, PTOrder.PTActivitySuccessEnum), strings)}
        End Function

        ''' <summary>
        ''' The call and put of the first tenor at the at-the-money strike, from PTOptionQuoteRow
        ''' (ask, bid) beside COptionQuote at the tenor's expiry, taken between two equal readings
        ''' of the row so that no price moved; then whether a strike far off is refused.
        ''' </summary>
        Public Function QuotesAtTheMoney() As Double()
            Dim cp As ICompanyPrices = _app.GetCurrentPrice(Eur)
            Dim tenor As String = _app.ExpiryList(Eur)(0).valueObject.tenor
            Dim row As New PTOptionQuoteRow(_app)
            row.Initialize(tenor, cp, _app.GetServerTime())
            Dim expiry As Date = cp.Settings.PricesSettings(tenor, _app.GetServerTime()).ExpirationDate
            Dim strike As Double = Math.Round(cp.Prices.PriceData(PriceValueTypes.Bid) / 0.005) * 0.005
            For attempt As Integer = 1 To 5
                Dim before As Double() = RowValues(row, strike)
                Dim direct As New List(Of Double)
                For Each type As fxbOptionType In {fxbOptionType.Call_, fxbOptionType.Put}
                    Dim q As IOptionQuote = New COptionQuote(cp, Nothing) With {.OptionType = type, .StrikePrice = strike, .ExpirationDate = expiry}
                    direct.Add(q.PriceData(PriceValueTypes.Ask))
                    direct.Add(q.PriceData(PriceValueTypes.Bid))
                Next
                If before.SequenceEqual(RowValues(row, strike)) Then
                    Dim ask, bid As Double
                    Return before.Concat(direct).Concat({row.strikeIncrement, If(row.GetOptionValues(strike + 100 * 0.005, ask, bid, fxbOptionType.Call_), 1, 0)}).ToArray()
                End If
            Next
            Throw New InvalidOperationException("The price moved at every reading")
        End Function

        Private Shared Function RowValues(row As PTOptionQuoteRow, strike As Double) As Double()
            Dim callAsk, callBid, putAsk, putBid As Double
            Assert.True(row.GetOptionValues(strike, callAsk, callBid, fxbOptionType.Call_))
            Assert.True(row.GetOptionValues(strike, putAsk, putBid, fxbOptionType.Put))
            Return {callAsk, callBid, putAsk, putBid}
        End Function

    End Class

    <Fact>
    Public Sub An_order_of_a_quantity_the_settings_refuse_comes_back_with_the_bad_value_code()
        Dim result As Object() = _program.BuyRefused(101)
        Assert.Equal(CInt(PTOrder.PTActivitySuccessEnum.gkOrderConfigBadValue), result(0))
        Assert.Equal("A value of the order is outside what the trading settings allow.", result(1))
    End Sub

    <Fact>
    Public Sub The_option_quote_row_gives_the_call_and_put_of_a_strike_as_COptionQuote_does()
        Dim values As Double() = _program.QuotesAtTheMoney()
        For i As Integer = 0 To 3
            Assert.True(values(i) > 0)
            Assert.Equal(values(i + 4), values(i))
        Next
        Assert.True(values(0) > values(1) AndAlso values(2) > values(3))
        Assert.Equal(0.005, values(8))
        Assert.Equal(0, values(9))
    End Sub

End Class
