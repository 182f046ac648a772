Imports BridgeTrader.BridgeTraderLink
Imports BridgeTraderInterfaces
Imports Xunit

''' <summary>
''' What the trading server pushes to the remoting client (orders, configuration, accounts,
''' liquidity providers, spreads), loaded as the client loads it.
''' </summary>
Public Class BridgeTraderServerDataTests

    Private Shared Function NewOrders() As COrders
        Dim orders As New COrders
        Dim spot As IOrderOpen = New COrderOpenSpot
        spot.Symbol = "EURUSD" : spot.PersonNumber = "100" : spot.Quantity = 2
        spot.BuyIndicator = BridgeTraderBuyIndicator.Buy : spot.OrderType = BridgeTraderOrderType.LIMIT
        spot.TimeInForce = BridgeTraderTimeInForce.GTC : spot.RequestedPrice = 1.1
        spot.ContingentStop.TimeInForce = BridgeTraderTimeInForce.GTC : spot.ContingentStop.RequestedPrice = 1.05
        Dim opt As IOrderOpenOption = New COrderOpenOption
        opt.Symbol = "USDJPY" : opt.PersonNumber = "100" : opt.Quantity = 1
        opt.BuyIndicator = BridgeTraderBuyIndicator.Sell : opt.OptionType = BridgeTraderOptionType.Put
        opt.Strike = 150.5 : opt.ExpireDate = New Date(2025, 3, 21) : opt.Strategy = OptionStrategies.Vanilla
        Dim close As IOrderClose = New COrderClose
        close.OpenTransactionNumber = "4711" : close.Quantity = 1 : close.OrderType = BridgeTraderOrderType.MARKET
        DirectCast(orders, IOrders).Add(spot)
        DirectCast(orders, IOrders).Add(opt)
        DirectCast(orders, IOrders).Add(close)
        Return orders
    End Function

    <Fact>
    Public Sub OrdersTravelAsTheClientSendsThemAndComeBackWhole()
        Dim sent As COrders = NewOrders()
        Dim back As IOrders = DirectCast(New COrders().Deserialize(sent.Serialize(True)), IOrders)

        Assert.Equal(DirectCast(sent, IOrders).ClientOrdersID, back.ClientOrdersID)
        Assert.Equal(3, back.Count)
        Dim spot = Assert.IsAssignableFrom(Of IOrderOpenSpot)(back(0))
        Assert.Equal("EURUSD", spot.Symbol)
        Assert.Equal(2, spot.Quantity)
        Assert.Equal(BridgeTraderBuyIndicator.Buy, spot.BuyIndicator)
        Assert.Equal(1.1, spot.RequestedPrice)
        Assert.Equal(1.05, spot.ContingentStop.RequestedPrice)
        Assert.Equal(BridgeTraderTimeInForce.None, spot.ContingentLimit.TimeInForce)
        Dim opt = Assert.IsAssignableFrom(Of IOrderOpenOption)(back(1))
        Assert.Equal(BridgeTraderOptionType.Put, opt.OptionType)
        Assert.Equal(150.5, opt.Strike)
        Assert.Equal(New Date(2025, 3, 21), opt.ExpireDate)
        Assert.Equal(OptionStrategies.Vanilla, opt.Strategy)
        Dim close = Assert.IsAssignableFrom(Of IOrderClose)(back(2))
        Assert.Equal("4711", close.OpenTransactionNumber)
        Assert.Equal(1, close.Quantity)
    End Sub

    <Fact>
    Public Sub OrdersWrittenAsJsonNameTheirTypesThroughTheBinder()
        Dim json As String = NewOrders().Serialize(False)

        Assert.Contains("""$type"":""orderopenspot""", json)
        Assert.Contains("""$type"":""orderopenoption""", json)
        Assert.Contains("""$type"":""orderclose""", json)
        Assert.Contains("""open_transaction_number"":""4711""", json)
    End Sub

    ''' <summary>
    ''' The server's order replies: each result goes to the order it names, one naming no order is
    ''' kept as unknown.
    ''' </summary>
    <Fact>
    Public Sub OrderResultsReachTheirOrders()
        Dim orders As IOrders = NewOrders()
        orders(0).ClientOrderID = "a" : orders(1).ClientOrderID = "b" : orders(2).ClientOrderID = "c"
        orders.DeserializeResults("<root><orderresult><client_order_id>b</client_order_id><activity_success>1</activity_success><transaction_number>42</transaction_number></orderresult>" &
                                  "<orderresult><client_order_id>x</client_order_id><activity_success>0</activity_success></orderresult></root>", Nothing, False)

        Assert.Null(orders(0).ExecutionResult)
        Assert.True(orders(1).ExecutionResult.Success)
        Assert.Equal("42", orders(1).ExecutionResult.TransactionNumber)
        Assert.Equal("x", Assert.Single(orders.UnknownResults).ClientOrderID)
    End Sub

    <Fact>
    Public Sub AnEmptyReplyFailsEveryOrder()
        Dim orders As IOrders = NewOrders()
        orders.DeserializeResults("", Nothing, False)

        Assert.False(orders(0).ExecutionResult.Success)
        Assert.Equal("Failure while deserializing results on server", orders(0).ExecutionResult.ExceptionMessage)
    End Sub

    Private Shared Function Field(name As String, value As Object) As String
        Return "<" & name & ">" & value.ToString() & "</" & name & ">"
    End Function

    ''' <summary>One account as the server lists it: element and field names are the hidden ones.</summary>
    Private Shared Function AccountXml() As String
        Return "<accounts><" & [Module].t(Of String)(3464172500UI) & ">" &
            Field([Module].w(Of String)(876101168UI), 100) & Field([Module].w(Of String)(277301700UI), 50) &
            Field([Module].w(Of String)(1309757820UI), "True") & Field([Module].v(Of String)(356699954UI), "FX,OPT") &
            "</" & [Module].t(Of String)(3464172500UI) & "></accounts>"
    End Function

    <Fact>
    Public Sub TheAccountListIsReadFromTheServersXml()
        Dim client As New BTRemotingClient(Nothing)
        Assert.True(client.LoadAccountInfo(AccountXml()))

        Dim account = DirectCast(client.GetAccounts()(100), accountInfoStruct)
        Assert.Equal(50, account.GroupNumber)
        Assert.True(account.IsDemoAccount)
        Assert.Equal(1, account.Multiplier)
        Assert.Equal({"FX", "OPT"}, account.RestrictedAccess)
    End Sub

    Private Shared Function ConfigRow(value As String, person As Integer, symbol As String, validStart As String, validEnd As String) As String
        Return "<rowconfig as_config_value=""" & value & """><personaccount as_person=""" & person & """" &
            If(symbol Is Nothing, "", " as_symbol_id=""" & symbol & """") & " ac_data_date=""2024-01-01""" &
            If(validStart Is Nothing, "", " as_valid_start=""" & validStart & """ as_valid_end=""" & validEnd & """") & " /></rowconfig>"
    End Function

    ''' <summary>
    ''' The most specific row that is valid on the date wins: the person's row for the symbol,
    ''' then the account's group row, then the default of everyone (person 1).
    ''' </summary>
    <Fact>
    Public Sub ConfigurationAnswersPerAccountAndSymbolWithinValidityDates()
        Dim client As New BTRemotingClient(Nothing)
        client.LoadAccountInfo(AccountXml())
        Assert.True(client.LoadConfiguration("<configuration><rowconfigtags rowcategory=""Limits""><rowconfigtag rowtag=""MaxQty"" rowindex=""0"">" &
            ConfigRow("10", 100, "7", "20240101 00:00", "20240131 23:59") & ConfigRow("20", 50, Nothing, Nothing, Nothing) &
            ConfigRow("30", 1, Nothing, Nothing, Nothing) & "</rowconfigtag></rowconfigtags></configuration>", False))
        Dim config As IConfiguration = client.Configuration()

        Assert.Equal("10", config.GetConfigurationString(100, "7", "Limits", "MaxQty", "", New Date(2024, 1, 15)))
        Assert.Equal("20", config.GetConfigurationString(100, "7", "Limits", "MaxQty", "", New Date(2024, 2, 15)))
        Assert.Equal("30", config.GetConfigurationString(200, "7", "Limits", "MaxQty", "", New Date(2024, 1, 15)))
        Assert.Equal("none", config.GetConfigurationString(100, "7", "Limits", "Other", "none"))
    End Sub

    ''' <summary>A person's row for symbol 0 and their row for no symbol are two rows.</summary>
    <Fact>
    Public Sub ARowForSymbolZeroIsKeptApartFromTheRowForNoSymbol()
        Dim client As New BTRemotingClient(Nothing)
        client.LoadConfiguration("<configuration><rowconfigtags rowcategory=""Limits""><rowconfigtag rowtag=""MaxQty"" rowindex=""0"">" &
            ConfigRow("10", 100, "0", Nothing, Nothing) & ConfigRow("20", 100, Nothing, Nothing, Nothing) & "</rowconfigtag></rowconfigtags></configuration>", False)
        Dim config As IConfiguration = client.Configuration()

        Assert.Equal("10", config.GetConfigurationString(100, "0", "Limits", "MaxQty", ""))
        Assert.Equal("20", config.GetConfigurationString(100, Nothing, "Limits", "MaxQty", ""))
    End Sub

    ''' <summary>A row valid Monday 08:00 to Friday 18:00 of the effective date's week.</summary>
    <Fact>
    Public Sub ConfigurationRowsCanBeValidOnWeekdays()
        Dim client As New BTRemotingClient(Nothing)
        client.LoadConfiguration("<configuration><rowconfigtags rowcategory=""Desk""><rowconfigtag rowtag=""Hours"" rowindex=""0"">" &
            ConfigRow("open", 1, Nothing, "eMon 08:00", "eFri 18:00") & "</rowconfigtag></rowconfigtags></configuration>", False)
        Dim config As IConfiguration = client.Configuration()

        Assert.Equal("open", config.GetConfigurationString(100, Nothing, "Desk", "Hours", "closed", New Date(2024, 1, 17, 12, 0, 0)))
        Assert.Equal("closed", config.GetConfigurationString(100, Nothing, "Desk", "Hours", "closed", New Date(2024, 1, 20, 12, 0, 0)))
    End Sub

    <Fact>
    Public Sub LiquidityProvidersAreReadFromTheServersXml()
        Dim client As New BTRemotingClient(Nothing)
        Dim row As String = "<lp>" & Field([Module].PXlcZ("570F764B7B687601"), 3) & Field([Module].YNlcZ("365D1C103B06"), "Bank A") &
            Field([Module].ZvlcZ("0427132F"), 1) & Field([Module].PXlcZ("4225433C7819"), 1) & Field([Module].qjlcZ("B3EFDB13AFE3"), 1) &
            Field([Module].PXlcZ("0F7C7950"), 2) & Field([Module].qjlcZ("49184F542043"), 0) & "</lp>"
        Assert.True(client.LoadLiquidityProviders("<lps>" & row & "<lp>" & Field([Module].PXlcZ("570F764B7B687601"), "x") & "</lp></lps>"))

        Dim lp As lpRowStruct = client.LPs.LiquidityProvider(3)
        Assert.Equal("Bank A", lp.lpName)
        Assert.Equal(2, lp.prefSettingsFeed)
        Assert.Equal(1, client.LiquidityProviders().Count)
        Assert.Equal(-1, client.LPs.LiquidityProvider(4).lpID)
    End Sub

    ''' <summary>
    ''' A customer's spot increment adds its office's, as the account list says (person type 1);
    ''' the option increments stand alone. The order of the server's elements changes neither.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SpreadsAreReadFromTheServersXmlAndAddUpAlongTheAccount(optionsFirst As Boolean)
        Dim client As New BTRemotingClient(Nothing)
        client.LoadAccountInfo("<accounts><" & [Module].t(Of String)(3464172500UI) & ">" & Field([Module].w(Of String)(876101168UI), 100) &
            Field([Module].v(Of String)(1018246060UI), 1) & Field([Module].v(Of String)(1016551929UI), 9) & "</" & [Module].t(Of String)(3464172500UI) & "></accounts>")
        Dim options As String = "<OptionSpreadIncrement><SpreadNumber>1</SpreadNumber><Symbol>EURUSD</Symbol><AccountNumber>100</AccountNumber><TxnType>1</TxnType><Ask>0.002</Ask><Bid>0.001</Bid></OptionSpreadIncrement>" &
            "<OptionSpreadIncrement><SpreadNumber>1</SpreadNumber><Symbol>EURUSD</Symbol><AccountNumber>9</AccountNumber><TxnType>1</TxnType><Ask>0.003</Ask><Bid>0.003</Bid></OptionSpreadIncrement>"
        Dim spot As String = "<SpotSpreadIncrement SpreadNumber=""1"" Symbol=""EURUSD""><Account AccountNumber=""100"" TxnType=""0"" Ask=""0.0002"" Bid=""0.0001"" />" &
            "<Account AccountNumber=""9"" TxnType=""0"" Ask=""0.0003"" Bid=""0.0004"" /></SpotSpreadIncrement>"
        client.LoadSpreads("<spreads>" & If(optionsFirst, options & spot, spot & options) & "</spreads>")
        Dim spreads As ISpreads = DirectCast(client, IBTRemotingClient).Spreads()

        Assert.Equal(0.0005, spreads.SpotAskIncrement("100", "EURUSD"), 10)
        Assert.Equal(0.0005, spreads.SpotBidIncrement("100", "EURUSD"), 10)
        Assert.Equal(0.002, spreads.OptionAskIncrement("100", "EURUSD"), 10)
        Assert.Equal(0, spreads.SpotAskIncrement("100", "GBPUSD"))
    End Sub

    ''' <summary>The server gives all its symbols one spread number; each symbol's increments are read.</summary>
    <Fact>
    Public Sub OneSpreadNumberCoversSeveralSymbols()
        Dim client As New BTRemotingClient(Nothing)
        client.LoadSpreads("<spreads>" &
            "<SpotSpreadIncrement SpreadNumber=""1"" Symbol=""EURUSD""><Account AccountNumber=""100"" TxnType=""0"" Ask=""0.0002"" Bid=""0.0001"" /></SpotSpreadIncrement>" &
            "<SpotSpreadIncrement SpreadNumber=""1"" Symbol=""GBPUSD""><Account AccountNumber=""100"" TxnType=""0"" Ask=""0.0003"" Bid=""0.0001"" /></SpotSpreadIncrement></spreads>")

        Assert.Equal(0.0003, DirectCast(client, IBTRemotingClient).Spreads().SpotAskIncrement("100", "GBPUSD"), 10)
    End Sub

End Class
