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

        ''' <summary>What a sold EUR/USD call of 30 days at the money adds to each account's initial margin, as the margin calculator asks for it.</summary>
        Public Function SoldCallMargin(ParamArray accounts As String()) As Double()
            _application.Login("trader", "trader1")
            Try
                Dim service = _application.GetFxBTraderService()
                Return accounts.Select(Function(account)
                                           Dim bid As IBTAccountBalanceInfo = Nothing, ask As IBTAccountBalanceInfo = Nothing
                                           Dim sold As New Order With {.PersonNumber = account, .Symbol = Eur, .BuySell = BuySell.Sell, .Type = Types.Call, .Quantity = 1,
                                               .Expiry = _application.GetServerTime().Date.AddDays(30), .Strike = Math.Round(_application.GetCurrentPrice(Eur).Prices.PriceData(PriceValueTypes.Mid), 4)}
                                           service.CalculateMargin(account, {sold}, {}, bid, ask)
                                           Return bid.InitialMargin - CType(_application.bridgeTrader.Accounts.GetAccount(account).Balances()(0), IBTAccountBalanceInfo).InitialMargin
                                       End Function).ToArray()
            Finally
                _application.Logoff()
            End Try
        End Function

        ''' <summary>
        ''' The program started, a EUR/USD call of 30 days at the money bought on account 1001 as the
        ''' ticket sends it, then the risk manager's model on the program's service, for account 1001,
        ''' with the same call simulated, and a buy limit far under the market waiting: whether every actual row has one of its symbols, the actual total's
        ''' symbol (the grid shows a total's delta only with one), the premium of the actual call and of the simulated one,
        ''' and the number of actual rows and of the account's filled positions.
        ''' </summary>
        Public Function RiskOfABoughtCall() As Object()
            Start()
            Try
                Dim trading As PTApplication = ProTrader.Main.Main.ptApplication
                Dim expiry As Date = trading.GetServerTime().Date.AddDays(30)
                Dim strike As Double = Math.Round(trading.GetCurrentPrice(Eur).Prices.PriceData(PriceValueTypes.Mid), 4)
                Dim premium As Double = trading.bridgeTrader.AccountOptionQuote("1001", Eur, expiry, strike, False, OptionStrategies.Vanilla, 0).PriceData(PriceValueTypes.Ask)
                Call New PTOrder(trading).OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.MARKET, BridgeTraderTimeInForce.None, Eur, premium, 1, 1001, strike,
                    BridgeTraderOptionType.call_option, expiry, -1, Nothing, HedgeType.None, False)
                Call New PTOrder(trading).OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.LIMIT, BridgeTraderTimeInForce.GTC, Eur, 0.5, 1, 1001, 0,
                    BridgeTraderOptionType.NotOption, Date.MinValue, -1, Nothing, HedgeType.None, False)
                Dim account As IBTAccount = trading.bridgeTrader.Accounts.GetAccount("1001")
                account.Reload()
                Dim model As New EvtaTro.Tools.RiskManager.View.ViewModel.RiskManagerViewModel(trading.GetFxBTraderService(), ProTrader.Main.Main.GetLanguageService())
                model.LoadAccount("1001")
                model.AddSimulated()
                model.SimulatedRows(0).Expiry = expiry
                model.SimulatedRows(0).Strike = strike
                model.Recalculate()
                Dim bought = model.ActualView.TableData.Rows.First(Function(r) r.Type = Types.Call AndAlso r.Strike = strike)
                Return {model.ActualView.TableData.Rows.All(Function(r) r.Symbol.GetValueOrDefault(-1) >= 0), model.ActualView.ActualTotal.Symbol, bought.Premium, model.SimulatedRows(0).Premium,
                        model.ActualView.TableData.Rows.Count, account.OpenPositions().Cast(Of IBTOpenPosition)().Count(Function(p) p.isFilled)}
            Finally
                [Stop]()
            End Try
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

    ''' <summary>The risk manager names an account's positions by the tool's symbols, values a held call as it values the same call simulated, and leaves waiting orders out.</summary>
    <Fact>
    Public Sub TheRiskManagerValuesAnAccountsPositionsAsItsSimulatedOnes()
        Dim result As Object() = _standIn.InClientDomain(Of Program)().RiskOfABoughtCall()
        Assert.True(CBool(result(0)))
        Assert.NotNull(result(1))
        Assert.InRange(CDbl(result(2)), CDbl(result(3)) * 0.99, CDbl(result(3)) * 1.01)
        Assert.Equal(result(5), result(4))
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
        Dim soldCall As Double() = _standIn.InClientDomain(Of Program)().SoldCallMargin("1001", "1002")
        Assert.True(soldCall(0) > 0 AndAlso soldCall(1) > soldCall(0), String.Join(" ", soldCall))
    End Sub

End Class
