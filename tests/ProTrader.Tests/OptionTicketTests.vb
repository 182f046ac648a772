Imports System.Windows.Forms
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' The order ticket opened from an option screen, as the program joins them, against the stand-in
''' trading server.
''' </summary>
Public Class OptionTicketTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    Public Class Program
        Inherits ScreenProgram

        ''' <summary>
        ''' Opens Option quotes on EUR/USD, clicks the ask of the call whose strike is nearest the
        ''' spot and places the ticket that opens for account 1001: the tenor and strike clicked,
        ''' the ticket's call, tenor and strike, its status, and the Open positions row of the order.
        ''' </summary>
        Public Function BuyTheClickedCall() As String()
            Start()
            Try
                Dim quotes As PTFormOptionQuotes = Open(Of PTFormOptionQuotes)(_main.QuotesToolStrip, "Option quotes")
                quotes.PTQuoteGridView.SetRowCellValue(0, quotes.PTQuoteGridView.Columns("col.cross.rate"), "EUR/USD")
                Dim view As PTGridDEView = quotes.PtGridOptionView
                WaitFor(Function() view.DataRowCount > 0)
                Dim spot As Double = ProTrader.Main.Main.ptApplication.GetCurrentPrice("EUR/USD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Bid)
                Dim handle As Integer = Enumerable.Range(0, view.DataRowCount).OrderBy(Function(i) Math.Abs(CDbl(view.GetRowCellValue(i, "col.strike")) - spot)).First()
                Dim strike As Decimal = CDec(view.GetRowCellValue(handle, "col.strike"))
                view.OnLinkedCellClicked(New LinkCellEventArgs(handle, view.Columns("col.ask")))
                Application.DoEvents()

                Dim ticket As PTFormOrder = Find(Of PTFormOrder)()
                WaitFor(Function() ticket.ButtonBuy.Enabled)
                Dim tenor As String = CType(ticket.cboTenor.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
                Dim shown As String = String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", ticket.RadioButtonCall.Checked, tenor, ticket.NumericUpDownStrike.Value)
                ticket.AccountSelector.AccountManager.SelectedPerson = "1001"
                ticket.ButtonBuy.PerformClick()
                WaitFor(Function() ticket.LabelStatus.Text.Contains("("))
                Dim orderNumber As String = ticket.LabelStatus.Text.Split("("c, ")"c)(1)

                ClickMenu("title.open.positions")
                Dim positions As PTFormOpenPositions = Find(Of PTFormOpenPositions)()
                Dim row As Func(Of PTGridRow) = Function() Rows(positions.PTOpenPositionsGridView).FirstOrDefault(Function(r) Cells(r, "col.order.number") = orderNumber)
                WaitFor(Function() row() IsNot Nothing)
                Return {String.Format(Globalization.CultureInfo.InvariantCulture, "True {0} {1}", quotes.selectedExpiry, strike), shown, ticket.LabelStatus.Text,
                        Cells(row(), "col.product", "col.buy.or.sell", "col.type", "col.strike")}
            Finally
                [Stop]()
            End Try
        End Function
    End Class

    <Fact>
    Public Sub AnOptionTicketFromTheOptionQuotesCarriesTheClickedOptionAndPlacesIt()
        Dim result As String() = _standIn.InClientDomain(Of Program)().BuyTheClickedCall()
        Assert.Equal(result(0), result(1))
        Assert.Contains("Processed", result(2))
        Assert.Equal("EUR/USD lbl.order.buy lbl.order.type.call " & result(0).Split(" "c)(2), result(3))
    End Sub

End Class
