Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports Xunit

''' <summary>
''' The program's facade against the stand-in trading server, started on free ports: the log-in,
''' the accounts, the company prices and their option expiries as the program's screens get them.
''' </summary>
Public Class PTApplicationTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program's PTApplication, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        Private ReadOnly _application As New PTApplication
        Private ReadOnly _updated As New List(Of ICompanyPrices)

        Public Sub New()
            AddHandler _application.OnApplicationUpdatePrice, AddressOf Application_OnApplicationUpdatePrice
        End Sub

        Private Sub Application_OnApplicationUpdatePrice(ByRef companyPrice As ICompanyPrices)
            SyncLock _updated
                _updated.Add(companyPrice)
            End SyncLock
        End Sub

        ''' <summary>Nothing, or the refusal's message with whether the application still counts as running.</summary>
        Public Function Login(user As String, password As String) As String
            Try
                _application.Login(user, password)
                Return Nothing
            Catch ex As Exception
                Return ex.Message & If(_application.running OrElse _application.bridgeTrader IsNot Nothing, " (running)", "")
            End Try
        End Function

        Public Sub Logoff()
            _application.Logoff()
        End Sub

        ''' <summary>
        ''' The bid of the first symbol's company prices before, the bid of the same prices once an
        ''' update of them was announced, whether the announced prices were those prices, and the
        ''' bid of historic prices taken at the start, then and at the end, and whether there are
        ''' none a day before the server started.
        ''' </summary>
        Public Function PriceMove() As Object()
            Dim symbol As String = _application.companySymbols(0).value
            Dim prices As ICompanyPrices = _application.GetCurrentPrice(symbol)
            Dim before As Double = prices.Prices.PriceData(PriceValueTypes.Bid)
            Dim historic As ICompanyPrices = _application.GetHistoricPrice(symbol, _application.GetServerTime())
            Dim historicBefore As Double = historic.Prices.PriceData(PriceValueTypes.Bid)
            WaitFor(Function() Announced(prices) AndAlso prices.Prices.PriceData(PriceValueTypes.Bid) <> before)
            Return {before, prices.Prices.PriceData(PriceValueTypes.Bid), Announced(prices), historicBefore, historic.Prices.PriceData(PriceValueTypes.Bid),
                    _application.GetHistoricPrice(symbol, _application.GetServerTime().AddDays(-1)) Is Nothing}
        End Function

        Private Function Announced(prices As ICompanyPrices) As Boolean
            SyncLock _updated
                Return _updated.Contains(prices)
            End SyncLock
        End Function

        ''' <summary>
        ''' The first symbol's expiry tenors, and the first tenor's at-the-money call of the user's
        ''' account: its expiry is the tenor's, its status and its ask premium.
        ''' </summary>
        Public Function FirstExpiryCall() As Object()
            Dim symbol As String = _application.companySymbols(0).value
            Dim expiries = _application.ExpiryList(symbol)
            Dim first As Models.Application.ExpiryDisplay = expiries(0).valueObject
            Dim spot As Double = _application.GetCurrentPrice(symbol).Prices.PriceData(PriceValueTypes.Bid)
            Dim quote As IOptionQuote = _application.bridgeTrader.AccountOptionQuote(_application.bridgeTrader.UserID, symbol, first.expiryDate, spot, False, OptionStrategies.Vanilla, 0)
            Return {String.Join(",", expiries.Select(Function(e) e.valueObject.tenor)), quote.ExpirationDate = first.expiryDate, quote.Status(), quote.PriceData(PriceValueTypes.Ask)}
        End Function

        ''' <summary>
        ''' Of each account's settings of the first symbol as the program reads them: the contract
        ''' size, the spot and option margin percents and the smallest stop or limit distance.
        ''' </summary>
        Public Function AccountValues() As Double()()
            Dim symbol As String = _application.companySymbols(0).value
            Return {"1001", "1002"}.Select(Function(account) New Double() {_application.GetContractSize(account, symbol)}.Concat(
                {SAMDataValues.DefaultMarginPercentSpot, SAMDataValues.DefaultMarginPercentOption, SAMDataValues.MinTradingIncrement}.Select(
                    Function(value) CType(_application.bridgeTrader, CBridgeTrader).AccountCompanyPrices(account, symbol).Settings.GetSAMData(value))).ToArray()).ToArray()
        End Function
    End Class

    Private Function LoggedIn() As Program
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        Assert.Null(program.Login("trader", "trader1"))
        Return program
    End Function

    <Fact>
    Public Sub AWrongPasswordIsRefusedWithTheServersMessageAndTheNextLogInSucceeds()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        Assert.Equal("Login failed", program.Login("trader", "wrong"))
        Assert.Null(program.Login("trader", "trader1"))
        program.Logoff()
    End Sub

    <Fact>
    Public Sub TheCompanyPricesOfTheAccountUpdateWhenTheServersPricesMoveAndHistoricOnesStayOrAreNone()
        Dim program As Program = LoggedIn()
        Dim move As Object() = program.PriceMove()
        Assert.NotEqual(move(0), move(1))
        Assert.True(CBool(move(2)))
        Assert.Equal(move(3), move(4))
        Assert.True(CBool(move(5)))
        program.Logoff()
    End Sub

    ''' <summary>The server's settings for the first symbol expire in 30, 91, 182 and 365 days.</summary>
    <Fact>
    Public Sub TheExpiriesComeFromTheServersSettingsAndAnOptionForTheFirstIsPriced()
        Dim program As Program = LoggedIn()
        Dim result As Object() = program.FirstExpiryCall()
        Assert.Equal("30D,91D,182D,365D", result(0))
        Assert.True(CBool(result(1)))
        Assert.Equal(PriceDataStatus.Valid, result(2))
        Assert.InRange(CDbl(result(3)), 0.001, 0.05)
        program.Logoff()
    End Sub

    ''' <summary>The stand-in's data: EUR/USD's lots of 100000 and stops 0.0005 away, the margin percents of accounts 1001 (2) and 1002 (3).</summary>
    <Fact>
    Public Sub TheServersAccountValuesReachTheSettingsTheProgramReads()
        Dim program As Program = LoggedIn()
        Assert.Equal({New Double() {100000, 2, 2, 0.0005}, New Double() {100000, 3, 3, 0.0005}}, program.AccountValues())
        program.Logoff()
    End Sub

    <Fact>
    Public Sub AToolsCallIsHandedOnAsTheProgramsMarketOptionOrder()
        Dim executed As IOrders = Nothing
        Dim service = New PTApplication().GetFxBTraderService()
        AddHandler service.Execute, Sub(sender, e) executed = DirectCast(sender, IOrders)
        Dim expiry As New Date(2026, 6, 4)
        service.ExecuteOrders({New EvtaTro.Tools.Common.Data.Order With {.PersonNumber = "1001", .Symbol = "EURUSD", .BuySell = EvtaTro.Tools.Common.UI.Data.BuySell.Sell,
                                                                          .Type = EvtaTro.Tools.Common.UI.Data.Types.Call, .Expiry = expiry, .Strike = 1.1, .Quantity = 2}})

        Dim order = DirectCast(Assert.Single(executed.Cast(Of IOrder)()), IOrderOpenOption)
        Assert.Equal({"1001", "EURUSD", "2"}, {order.PersonNumber, order.Symbol, CStr(order.Quantity)})
        Assert.Equal({BridgeTraderBuyIndicator.Sell, BridgeTraderOrderType.MARKET, BridgeTraderOptionType.Call}, {order.BuyIndicator, CType(order.OrderType, Object), order.OptionType})
        Assert.Equal(1.1, order.Strike)
        Assert.Equal(expiry, order.ExpireDate)
    End Sub

End Class
