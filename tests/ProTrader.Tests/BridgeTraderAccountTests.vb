Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports BridgeTrader.BridgeTraderLink
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' An account as the program uses it: its rows as the site lists them, its balances, summaries
''' and margin.
''' </summary>
Public Class BridgeTraderAccountTests

    ''' <summary>An interface whose calls answer is given, by member name and arguments.</summary>
    Private Class Fake(Of T)
        Inherits RealProxy
        Private ReadOnly _answer As Func(Of String, Object(), Object)
        Private Sub New(answer As Func(Of String, Object(), Object))
            MyBase.New(GetType(T))
            _answer = answer
        End Sub
        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim c = DirectCast(msg, IMethodCallMessage)
            Return New ReturnMessage(_answer(c.MethodName, c.Args), Nothing, 0, c.LogicalCallContext, c)
        End Function
        Public Shared Function Make(answer As Func(Of String, Object(), Object)) As T
            Return DirectCast(New Fake(Of T)(answer).GetTransparentProxy(), T)
        End Function
    End Class

    Private Shared ReadOnly EurUsd As ISymbol = Fake(Of ISymbol).Make(
        Function(name, args) If(name = "get_ID", CObj(7), If(name = "get_IsG10", CObj(True), "EURUSD")))

    ''' <summary>The account's prices: bid 1.12, ask 1.13; the default spot margin as given.</summary>
    Private Shared Function Prices(spotMargin As Double) As ICompanyPrices
        Dim quotes = Fake(Of IPrices).Make(Function(name, args) If(CType(args(0), PriceValueTypes) = PriceValueTypes.Bid, 1.12, 1.13))
        Dim settings = Fake(Of ICompanySettings).Make(Function(name, args) spotMargin)
        Return Fake(Of ICompanyPrices).Make(Function(name, args) If(name = "get_Prices", quotes, If(name = "get_Settings", CObj(settings), EurUsd)))
    End Function

    ''' <summary>A trader with no login, whose pricing link knows EURUSD and the account's prices.</summary>
    Private Shared Function Trader(configuration As String) As CBridgeTrader
        Dim bt As New CBridgeTrader(New FxBPrices.CFXCalendar())
        Dim symbols = Fake(Of ISymbolCollection).Make(Function(name, args) If(name = "Count", CObj(0), EurUsd))
        Dim connector = Fake(Of IBTConnector).Make(
            Function(name, args) If(name = "GetAllSymbols", CObj(symbols), Prices(5)))
        bt.sBTC(connector)
        DirectCast(bt.RemotingClient, BTRemotingClient).LoadConfiguration("<configuration>" & configuration & "</configuration>", False)
        Return bt
    End Function

    Private Shared Function Row(account As Integer, order As Integer, side As String, status As String, qty As Integer, fill As Double, Optional extra As String = "") As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture,
            "<row><account_number>{0}</account_number><product>EURUSD</product><base_currency>USD</base_currency><order_number>{1}</order_number>" &
            "<txn_type>0</txn_type><buy_sell>{2}</buy_sell><open_close>O</open_close><status>{3}</status><qty>{4}</qty>" &
            "<contract_size>100000</contract_size><fill_price>{5}</fill_price><order_date>2024-01-0{1}T10:00:00</order_date>{6}</row>",
            account, order, side, status, qty, fill, extra)
    End Function

    Private Shared Function Account(bt As CBridgeTrader, ParamArray rows As String()) As CBTAccount
        Dim a = DirectCast(DirectCast(bt, IBridgeTrader).Accounts.GetAccount("100"), CBTAccount)
        a.Load("<queryresults>" & String.Concat(rows) & "</queryresults>")
        Return a
    End Function

    Private Shared Function MarginStyle(style As Integer) As String
        Return "<rowconfigtags rowcategory=""Margin Calc Style""><rowconfigtag rowtag="""" rowindex=""0""><rowconfig as_config_value=""" & style &
            """><personaccount as_person=""1"" ac_data_date=""2024-01-01"" /></rowconfig></rowconfigtag></rowconfigtags>"
    End Function

    <Fact>
    Public Sub BalancesGiveCashExcessNetLiquidityAndMarginPercent()
        Dim a = Account(Trader(""),
            Row(100, 1, "B", "F", 2, 1.1, "<TotalInitialMargin>4000</TotalInitialMargin><CreditLine>2000</CreditLine><EndBalance>10000</EndBalance>"),
            Row(100, 2, "S", "P", 1, 0))

        Dim balance = DirectCast(Assert.Single(a.Balances()), IBTAccountBalanceInfo)
        Dim liquidity = balance.GetCurrentLiquidityInfo()
        Assert.Equal(6000, balance.CashExcess)
        Assert.Equal(4000, liquidity.DayCashPNL)
        Assert.Equal(14000, liquidity.NetLiquidity)
        Assert.Equal(4, liquidity.MarginPercent)
        Assert.False(liquidity.InMarginDeficit)
    End Sub

    <Fact>
    Public Sub MarginAboveNetLiquidityIsADeficit()
        Dim a = Account(Trader(""), Row(100, 1, "S", "P", 1, 0, "<TotalInitialMargin>8000</TotalInitialMargin><CreditLine>0</CreditLine><EndBalance>6000</EndBalance>"))

        Dim liquidity = DirectCast(Assert.Single(a.Balances()), IBTAccountBalanceInfo).GetCurrentLiquidityInfo()
        Assert.Equal(0.75, liquidity.MarginPercent)
        Assert.True(liquidity.InMarginDeficit)
    End Sub

    <Fact>
    Public Sub ProductSummaryAveragesBuyAndSellPrices()
        Dim a = Account(Trader(""), Row(100, 1, "B", "F", 1, 1.1), Row(100, 2, "B", "F", 3, 1.2), Row(100, 3, "S", "F", 2, 1.3), Row(100, 4, "B", "P", 5, 0))

        Dim summary = Assert.Single(a.SpotSummaries)
        Assert.Equal(1.175, summary.AverageBuy, 10)
        Assert.Equal(1.3, summary.AverageSell, 10)
        Assert.Equal(4, summary.QuantityBuy)
        Assert.Equal(200000, summary.TotalQuantitySell)
    End Sub

    ''' <summary>
    ''' 5% of 1.20 is 0.06: the worst of the sixteen moves is the full one down, 0.06 on two lots
    ''' of 100000 (the ±2 moves count 35%).
    ''' </summary>
    <Fact>
    Public Sub ScenarioMarginIsTheWorstScenarioLoss()
        Dim a = Account(Trader(MarginStyle(0)), Row(100, 1, "B", "F", 2, 1.1))

        Assert.Equal(12000, a.ProductMargin("EURUSD", Prices(5), 1.2))
    End Sub

    <Fact>
    Public Sub NfaMarginIsTheFlatAmountPerLot()
        Dim a = Account(Trader(MarginStyle(1)), Row(100, 1, "B", "F", 2, 1.1), Row(100, 2, "S", "F", 1, 1.15))

        Assert.Equal(3000, a.ProductMargin("EURUSD", Prices(1000), 1.2))
    End Sub

    ''' <summary>A sold call under a fixed per-lot margin is margined without pricing it.</summary>
    <Fact>
    Public Sub ASoldOptionUnderFixedMarginIsMargined()
        Dim a = Account(Trader(MarginStyle(0)), Row(100, 1, "B", "F", 2, 1.1),
            Row(100, 2, "S", "F", 1, 0.01).Replace("<txn_type>0</txn_type>", "<txn_type>1</txn_type><option_type>1</option_type><strike_price>1.2</strike_price>"))

        Assert.Null(Record.Exception(Sub() a.ProductMargin("EURUSD", Prices(1000), 1.2)))
    End Sub

    <Fact>
    Public Sub NoPositionsNoMargin()
        Dim a = Account(Trader(MarginStyle(0)), Row(100, 1, "B", "F", 2, 1.1))

        Assert.Equal(0, a.ProductMargin("GBPUSD", Nothing, 1.3))
    End Sub

End Class
