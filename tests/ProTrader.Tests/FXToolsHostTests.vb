Imports BridgeTraderInterfaces
Imports EvtaTro.Tools.Common.Data
Imports EvtaTro.Tools.Common.UI.Data
Imports FxBPricesInterfaces
Imports System.Windows.Forms
Imports ProTrader.Base
Imports Xunit

''' <summary>
''' The FX tools as the program hosts them, logged in to the stand-in trading server: a tool opened
''' from the main window, and the host's margin calculator.
''' </summary>
Public Class FXToolsHostTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program's side, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        Private Const Eur As String = "EUR" & FxBPrices.CExchangeRate.CExchangeRate_Base & "USD"
        Private ReadOnly _application As New PTApplication

        ''' <summary>
        ''' With account 1001's 2% margin and EUR/USD's lots of 100000 as the stand-in's data gives them:
        ''' the account's initial margin and cash excess now, after selling (bid) and after buying
        ''' (ask) a spot lot as the margin calculator asks for them, and the pair's mid.
        ''' </summary>
        Public Function SpotLotMargin() As Double()
            _application.Login("trader", "trader1")
            Try
                Dim service = _application.GetFxBTraderService()
                Dim now As IBTAccountBalanceInfo = CType(_application.bridgeTrader.Accounts.GetAccount("1001").Balances()(0), IBTAccountBalanceInfo)
                Dim bid As IBTAccountBalanceInfo = Nothing, ask As IBTAccountBalanceInfo = Nothing
                service.CalculateMargin("1001", {Lot(BuySell.Sell)}, {Lot(BuySell.Buy)}, bid, ask)
                Return {now.InitialMargin, now.CashExcess, bid.InitialMargin, bid.CashExcess, ask.InitialMargin, ask.CashExcess,
                        _application.GetCurrentPrice(Eur).Prices.PriceData(PriceValueTypes.Mid)}
            Finally
                _application.Logoff()
            End Try
        End Function

        ''' <summary>
        ''' Starts the program as Sub Main does, logged in, then opens the margin calculator from the
        ''' main window's Tools menu: the window's title and, once the tool has loaded, the texts
        ''' of its account and symbol choices.
        ''' </summary>
        Public Function MarginCalculatorFromTheMenu() As String()
            Start()
            Try
                Dim choices As EvtaTro.Tools.Common.UI.DevEx.Controls.PTDevxLookUpEdit() = OpenMarginCalculator()
                Return {Find(Of ProTrader.Forms.PTFormFXTools)().Text, choices(0).Text, choices(1).Text, Eur}
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Starts the program, opens the option calculator and then the margin calculator from the
        ''' Tools menu and executes the margin calculator's call of 3 lots for account 1002; once the
        ''' summary has its premium, executes it: the summaries opened, the order's quantity, its result
        ''' and then the quantities of account 1002's filled positions (its group's order waits).
        ''' </summary>
        Public Function ExecuteFromOneOfTwoTools() As String()
            Start()
            Try
                Tools().DropDownItems(ProTrader.Forms.PTFormFXTools.FXToolTypes.OptionCalculator).PerformClick()
                OpenMarginCalculator()(0).EditValue = "1002"
                Dim tool As Control = Find(Of EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl)()
                All(tool).OfType(Of DevExpress.XtraEditors.SpinEdit)().Last().Value = 3
                All(tool).OfType(Of DevExpress.XtraEditors.SimpleButton)().Last().PerformClick()
                Dim summary As ProTrader.Forms.PTFormOrderResult = Find(Of ProTrader.Forms.PTFormOrderResult)()
                Dim order As IOrderOpen = summary.ProcessingOrders.Cast(Of IOrderOpen)().Single()
                WaitFor(Function() order.RequestedPrice.HasValue)
                summary.btnPlaceOrder.PerformClick()
                Dim result As Func(Of String) = Function() Cells(Rows(summary.PTOrderResultGridView).First(), "col.result")
                WaitFor(Function() result() = ProTrader.Main.Main.Strings.GetValue("status.order.sucess.processed"))
                Dim account As IBTAccount = ProTrader.Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount("1002")
                account.Reload()
                Return {CStr(Application.OpenForms.OfType(Of ProTrader.Forms.PTFormOrderResult)().Count()), CStr(order.Quantity), result(),
                        String.Join(",", account.OpenPositions().Cast(Of IBTPosition)().Where(Function(p) p.isFilled).Select(Function(p) p.Quantity))}
            Finally
                [Stop]()
            End Try
        End Function

        Private Function Tools() As ToolStripMenuItem
            Return _main.MainFormMenuStrip.Items.OfType(Of ToolStripMenuItem).Single(Function(m) m.Text = ProTrader.Main.Main.Strings.GetValue("menu.tools"))
        End Function

        ''' <summary>Opens the margin calculator from the Tools menu; its account and symbol choices once it has loaded.</summary>
        Private Function OpenMarginCalculator() As EvtaTro.Tools.Common.UI.DevEx.Controls.PTDevxLookUpEdit()
            Tools().DropDownItems(ProTrader.Forms.PTFormFXTools.FXToolTypes.MarginCalculator).PerformClick()
            Dim choices As EvtaTro.Tools.Common.UI.DevEx.Controls.PTDevxLookUpEdit() = {}
            WaitFor(Function()
                        Dim tool As Control = Find(Of EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl)()
                        If tool IsNot Nothing Then choices = All(tool).OfType(Of EvtaTro.Tools.Common.UI.DevEx.Controls.PTDevxLookUpEdit)().ToArray()
                        Return choices.Length > 1 AndAlso choices(1).Text <> ""
                    End Function)
            Return choices
        End Function

        Private Shared Function Lot(side As BuySell) As Order
            Return New Order With {.PersonNumber = "1001", .Symbol = Eur, .BuySell = side, .Type = Types.Cash, .Quantity = 1}
        End Function
    End Class

    <Fact>
    Public Sub TheMarginCalculatorOpensFromTheToolsMenuWithTheUsersAccountsAndSymbols()
        Dim result As String() = _standIn.InClientDomain(Of Program)().MarginCalculatorFromTheMenu()
        Assert.Equal({"Margin Calculator", "100", result(3)}, result.Take(3))
    End Sub

    ''' <summary>
    ''' An Execute of one of two open tools opens one summary, with the quantity typed, and its call,
    ''' priced there, fills once at the server.
    ''' </summary>
    <Fact>
    Public Sub AToolsExecuteOpensItsOwnSummaryAndTheOrderFillsOnceWithItsQuantity()
        Assert.Equal({"1", "3", "Processed", "3"}, _standIn.InClientDomain(Of Program)().ExecuteFromOneOfTwoTools())
    End Sub

    ''' <summary>
    ''' The worst of the margin scenarios of one lot is the full move against it, 2% of its value,
    ''' on either side; the cash excess falls by as much.
    ''' </summary>
    <Fact>
    Public Sub TheMarginCalculatorAddsTheOrdersMarginToTheAccountsOnEitherSide()
        Dim result As Double() = _standIn.InClientDomain(Of Program)().SpotLotMargin()
        Dim lotMargin As Double = 0.02 * result(6) * 100000
        For Each side As Integer In {2, 4}
            Assert.InRange(result(side) - result(0), lotMargin - 5, lotMargin + 5)
            Assert.Equal(result(1) - (result(side) - result(0)), result(side + 1), 2)
        Next
    End Sub

End Class
