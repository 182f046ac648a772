Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports BridgeTraderInterfaces
Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' The client's jobs against the stand-in trading server (stubs/TradingServer), started on free
''' ports: 002's CBridgeTrader and 001's CPricesRemote as the program joins them. The client reads
''' the site and the trading link's address from the program's settings, so it runs in an
''' application domain of its own whose settings point at the server.
''' </summary>
Public Class TradingServerTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private Const Eur As String = "EUR" & CExchangeRate.CExchangeRate_Base & "USD"
    Private ReadOnly _standIn As StandIn

    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    Public Class StandIn
        Implements IDisposable

        Private ReadOnly _server As Process
        Private ReadOnly _domain As AppDomain
        Private ReadOnly _settingsFile As String

        Public Sub New()
            Dim ports As Integer() = FreePorts(3)
            Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
            Dim arguments As String = String.Format("HttpPort={0} RemotingPort={1} PricingPort={2} DataFile=TradingServer.data.xml", ports(0), ports(1), ports(2))
            Dim onMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
            Dim start As New ProcessStartInfo(If(onMono, "mono", Path.Combine(folder, "TradingServer.exe")), If(onMono, """" & Path.Combine(folder, "TradingServer.exe") & """ ", "") & arguments) With {.UseShellExecute = False}
            _server = Process.Start(start)
            Dim until As Date = Date.UtcNow.AddSeconds(60)
            Do Until Listening(ports(0)) OrElse _server.HasExited OrElse Date.UtcNow > until
                Threading.Thread.Sleep(100)
            Loop

            _settingsFile = Path.Combine(Path.GetTempPath(), "TradingServerTests" & ports(0) & ".config")
            Dim testSettings As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
            Dim settings As XDocument = If(File.Exists(testSettings), XDocument.Load(testSettings), New XDocument(<configuration/>))
            settings.Root.Add(<appSettings>
                                  <add key="BridgeTraderSiteURL" value=<%= "http://127.0.0.1:" & ports(0) & "/trading/" %>/>
                                  <add key="BTRemotingHost" value="127.0.0.1"/>
                                  <add key="BTRemotingPort" value=<%= ports(1) %>/>
                              </appSettings>)
            settings.Save(_settingsFile)
            Dim setup As AppDomainSetup = AppDomain.CurrentDomain.SetupInformation
            setup.ConfigurationFile = _settingsFile
            _domain = AppDomain.CreateDomain("client", Nothing, setup)
        End Sub

        ''' <summary>Ports no one listens on, held together while they are chosen so that they differ.</summary>
        Private Shared Function FreePorts(count As Integer) As Integer()
            Dim listeners As TcpListener() = Enumerable.Range(0, count).Select(Function(i) New TcpListener(IPAddress.Loopback, 0)).ToArray()
            Array.ForEach(listeners, Sub(l) l.Start())
            FreePorts = listeners.Select(Function(l) DirectCast(l.LocalEndpoint, IPEndPoint).Port).ToArray()
            Array.ForEach(listeners, Sub(l) l.Stop())
        End Function

        Private Shared Function Listening(port As Integer) As Boolean
            Try
                Using connection As New TcpClient("127.0.0.1", port)
                    Return True
                End Using
            Catch ex As SocketException
                Return False
            End Try
        End Function

        ''' <summary>A new program side, logged in as the data file's user.</summary>
        Public Function LoggedIn() As Client
            Dim result As Client = NewClient()
            Assert.Null(result.Login("trader", "trader1"))
            Return result
        End Function

        Public Function NewClient() As Client
            Return InClientDomain(Of Client)()
        End Function

        ''' <summary>A new object of the type in the client's application domain.</summary>
        Public Function InClientDomain(Of T As MarshalByRefObject)() As T
            Return DirectCast(_domain.CreateInstanceAndUnwrap(GetType(T).Assembly.FullName, GetType(T).FullName), T)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The client's domain is left to the process's end: under Mono, unloading it while its pool threads still ran
            ' aborted the test host now and then.
            If Not _server.HasExited Then _server.Kill()
            File.Delete(_settingsFile)
        End Sub
    End Class

    ''' <summary>The program's side of the link, in the client's application domain.</summary>
    Public Class Client
        Inherits MarshalByRefObject

        Private _bt As CBridgeTrader

        Private ReadOnly Property Trader As IBridgeTrader
            Get
                Return _bt
            End Get
        End Property

        ''' <summary>Logs in as the program does: Nothing, or the error's message.</summary>
        Public Function Login(user As String, password As String) As String
            _bt = New CBridgeTrader(New CFXCalendar(True))
            Try
                Trader.Login("ProTrader", user, password)
                Return Nothing
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Sub Logout()
            Trader.Logout()
        End Sub

        ''' <summary>The account's bid and ask of a symbol.</summary>
        Public Function Prices(account As String, symbol As String) As Double()
            Trader.ConfigureFxBRemote()
            Dim current As IPrices = _bt.AccountCompanyPrices(account, symbol).Prices
            Return {current.PriceData(PriceValueTypes.Bid), current.PriceData(PriceValueTypes.Ask)}
        End Function

        ''' <summary>The mid price, status and volatility of the account's call on a symbol.</summary>
        Public Function CallQuote(account As String, symbol As String, expiry As Date, strike As Double) As Object()
            Dim quote As IOptionQuote = _bt.AccountOptionQuote(account, symbol, expiry, strike, False, OptionStrategies.Vanilla, 0)
            Return {quote.PriceDataUnrounded(PriceValueTypes.Mid), quote.Status(), DirectCast(quote, COptionQuote).VolatilityUsed(PriceValueTypes.Mid)}
        End Function

        ''' <summary>Buys a spot lot at a limit, good until cancelled: the order's transaction number, or why it was refused.</summary>
        Public Function Buy(account As String, symbol As String, limit As Double) As String
            Dim order As IOrderOpen = New COrderOpenSpot
            order.Symbol = symbol : order.PersonNumber = account : order.Quantity = 1 : order.BuyIndicator = BridgeTraderBuyIndicator.Buy
            order.OrderType = BridgeTraderOrderType.LIMIT : order.TimeInForce = BridgeTraderTimeInForce.GTC : order.RequestedPrice = limit
            Return Place(order)
        End Function

        Public Function Cancel(transaction As String) As String
            Dim order As IOrderCancel = New COrderCancel
            order.OpenTransactionNumber = transaction
            Return Place(order)
        End Function

        Private Function Place(order As IOrder) As String
            Trader.PlaceOrder(order)
            Return If(order.ExecutionResult.Success, order.ExecutionResult.TransactionNumber, order.ExecutionResult.ActivitySuccessText)
        End Function

        Private Shared Function Row(position As IBTPosition) As String
            Return position.OrderNumber & If(position.isFilled, " filled", If(position.isCancelled, " cancelled", " waiting"))
        End Function

        ''' <summary>The account's open rows, read anew from the site.</summary>
        Public Function OpenRows(account As String) As String()
            Dim rows As IBTAccount = Trader.Accounts.GetAccount(account)
            rows.Reload()
            Return rows.OpenPositions().Cast(Of IBTPosition)().Select(AddressOf Row).ToArray()
        End Function

        Public Function ClosedRows(account As String) As String()
            Return Trader.Accounts.GetAccount(account).ClosedCancelledPositions(Date.UtcNow.Date, BridgeTraderReportCoverages.CoverageForwardClosedAll).Cast(Of IBTPosition)().Select(AddressOf Row).ToArray()
        End Function

    End Class

    ''' <summary>The server's settings give the option its volatility (8% at 91 days).</summary>
    <Fact>
    Public Sub A_symbols_prices_come_back_and_an_option_on_it_is_priced()
        Dim client As Client = _standIn.LoggedIn()
        Dim prices As Double() = client.Prices("1001", Eur)
        Assert.InRange(prices(0), 1, 1.2)
        Assert.True(prices(1) > prices(0))

        Dim quote As Object() = client.CallQuote("1001", Eur, Date.UtcNow.Date.AddDays(91), prices(0))
        Assert.Equal(PriceDataStatus.Valid, quote(1))
        Assert.Equal(0.08, CDbl(quote(2)), 2)
        Assert.InRange(CDbl(quote(0)), 0.01, 0.03)
        client.Logout()
    End Sub

    <Fact>
    Public Sub A_pending_order_is_cancelled()
        Dim client As Client = _standIn.LoggedIn()
        Dim order As String = client.Buy("1001", Eur, 0.5)
        Assert.Contains(order & " waiting", client.OpenRows("1001"))

        Assert.Equal(order, client.Cancel(order))
        Assert.DoesNotContain(client.OpenRows("1001"), Function(r) r.StartsWith(order & " "))
        Assert.Contains(order & " cancelled", client.ClosedRows("1001"))
        client.Logout()
    End Sub

End Class
