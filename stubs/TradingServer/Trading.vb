Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports BridgeTraderInterfaces

''' <summary>
''' Stand-in trading server (stubs/TradingServer), not the product's server: what it keeps and
''' does. The user, accounts and symbols come from its data file; sessions start at a login with
''' the user's name and password. Orders the client sends are carried out here on the accounts'
''' positions (a quantity above the user's largest order is refused with the code ConfigBadValue):
''' a market order, or a limit order the market has reached, fills at the market; other
''' limit and stop orders wait, and fill when the market reaches them (OCO orders only wait); an
''' option fills at its requested premium; a close fills against an open position, a cancel ends a
''' waiting order. An order's contingent stop and limit wait from its fill on, on the other side:
''' the first the market reaches closes the position and cancels the other. A group's open orders
''' (IOrdersGroupOpen of a group of the data file) go on its member accounts under one new group
''' order number, which their rows carry; a group's first orders in the data file are placed so when
''' the server starts. The replies and messages are written in the shapes the client reads: 002's
''' own row class (CBTPosition) for positions, root/orderresult for order results, the placeholder
''' names of [Module] (000) where the client reads hidden names.
''' </summary>
Public Class Trading

    Public Class Account
        Public Number As Integer
        Public Data As XElement
        Public Balance As Double
        Public ReadOnly Open As New List(Of CBTPosition)
        Public ReadOnly Closed As New List(Of CBTPosition)

        Public ReadOnly Property Currency As String
            Get
                Return Data.@currency
            End Get
        End Property
    End Class

    Public Const PricesUri As String = "FxBPrices"
    ''' <summary>The result code of an order with a value the settings refuse (the client's gkOrderConfigBadValue).</summary>
    Public Const ConfigBadValue As Integer = 3

    Public ReadOnly Prices As Market
    Public ReadOnly Accounts As New SortedDictionary(Of Integer, Account)
    Public ReadOnly SyncRoot As New Object
    Private ReadOnly _data As XElement
    Private ReadOnly _user As XElement
    Private ReadOnly _sessions As New HashSet(Of String)
    Private ReadOnly _rowSerializer As New XmlSerializer(GetType(CBTPosition))
    Private ReadOnly _pageSerializer As New XmlSerializer(GetType(CBTAccount.XmlPositions))
    Private _lastOrder As Long
    ''' <summary>The contingent stop and limit of orders still waiting, by order number.</summary>
    Private ReadOnly _ifDone As New Dictionary(Of Long, IOrderOpen)

    ''' <summary>Pending orders the market filled: their account and order numbers.</summary>
    Public Event OrdersFilled(changed As Dictionary(Of Integer, List(Of Long)))

    ''' <summary>Set by the program: the pricing object's port, for the login reply.</summary>
    Public PricingPort As Integer

    Public Sub New(data As XElement)
        _data = data
        _user = data.<user>.Single()
        For Each account As XElement In data.<account>
            Accounts(CInt(account.@number)) = New Account With {.Number = CInt(account.@number), .Data = account, .Balance = Market.Num(account, "balance")}
        Next
        Prices = New Market(data)
        AddHandler Prices.PriceChanged, AddressOf FillWaitingOrders
        For Each group As XElement In data.<group>
            For Each order As XElement In group.<order>
                Dim orders As IOrdersGroupOpen = New COrdersGroupOpen
                orders.GroupNumber = group.@number
                For Each member As String In group.@accounts.Split(" "c)
                    Dim open As IOrderOpen = New COrderOpenSpot
                    open.Symbol = order.@symbol : open.PersonNumber = member : open.Quantity = CInt(order.@quantity)
                    open.OrderType = BridgeTraderOrderType.LIMIT : open.TimeInForce = BridgeTraderTimeInForce.GTC : open.RequestedPrice = Market.Num(order, "limit")
                    open.BuyIndicator = If(order.@side = "S", BridgeTraderBuyIndicator.Sell, BridgeTraderBuyIndicator.Buy)
                    orders.Add(open)
                Next
                Execute(orders, New Dictionary(Of Integer, List(Of Long)))
            Next
        Next
    End Sub

    ''' <summary>Where the remoting object is published: the site's name, the login timeout, BTRemoting.</summary>
    Public ReadOnly Property RemotingUri As String
        Get
            Return _data.@sitename & "/" & _data.@logintimeout & "/BTRemoting"
        End Get
    End Property

    Public Shared Function ErrorPage(message As String) As String
        Return New XElement("error", message).ToString()
    End Function

#Region "Sessions and pages"

    Public Function IsSession(sessionId As String) As Boolean
        SyncLock SyncRoot
            Return sessionId IsNot Nothing AndAlso _sessions.Contains(sessionId)
        End SyncLock
    End Function

    ''' <summary>The session a text starts with (the person page's query joins it to the number).</summary>
    Public Function SessionAtStart(text As String) As String
        SyncLock SyncRoot
            Return _sessions.FirstOrDefault(Function(s) text.StartsWith(s, StringComparison.Ordinal))
        End SyncLock
    End Function

    ''' <summary>
    ''' A new session for the user's name and password, or the same for a live session id; the
    ''' reply holds the user's names under its first element and the settings the client reads.
    ''' </summary>
    Public Function Login(form As Dictionary(Of String, String), siteUrl As String) As String
        Dim sessionId As String = Nothing
        If form.TryGetValue("sessionid", sessionId) Then
            If Not IsSession(sessionId) Then Return ErrorPage("The session has expired")
        ElseIf form.ContainsKey("userid") AndAlso form("userid") = _user.@name AndAlso form.ContainsKey("password") AndAlso form("password") = _user.@password Then
            sessionId = Guid.NewGuid().ToString("N")
            SyncLock SyncRoot
                _sessions.Add(sessionId)
            End SyncLock
        Else
            Return ErrorPage("Wrong user name or password")
        End If
        Dim reply As XElement =
            <login>
                <user><fullname><%= _user.@fullname %></fullname><username><%= _user.@name %></username></user>
                <sessionid><%= sessionId %></sessionid>
                <expiration><%= Date.UtcNow.AddDays(1).ToString("s") %></expiration>
                <userid><%= _user.@person %></userid>
                <siteurl><%= siteUrl & _data.@sitename & "/" %></siteurl>
                <logintimeout><%= _data.@logintimeout %></logintimeout>
                <pricingserver1>tcp://127.0.0.1:</pricingserver1>
                <pricingport1><%= PricingPort & "/" & PricesUri %></pricingport1>
                <%= _user.<site>.Elements() %>
            </login>
        Return reply.ToString(SaveOptions.DisableFormatting)
    End Function

    Public Sub Logoff(sessionId As String)
        SyncLock SyncRoot
            _sessions.Remove(sessionId)
        End SyncLock
    End Sub

    Public Function Version() As String
        Return New XElement("version", New XElement("serverversion", _data.@serverversion)).ToString()
    End Function

    Public Function Locales() As String
        Return _user.<locales>.Single().ToString()
    End Function

    Public Function TabPrivileges() As String
        Return _user.<tabs>.Single().ToString()
    End Function

    Public Function ReportList() As String
        Return New XElement("reports", _data.<report>).ToString()
    End Function

    ''' <summary>A person: an account's holder or the user.</summary>
    Public Function Person(number As String) As String
        Dim account As Account = FindAccount(number)
        Dim holder As XElement
        If account IsNot Nothing Then
            holder = <person personnumber=<%= account.Number %> firstname=<%= account.Data.@firstname %> lastname=<%= account.Data.@lastname %> persontype="1" fee="0"/>
        ElseIf number = _user.@person Then
            holder = <person personnumber=<%= number %> lastname=<%= _user.@fullname %> persontype=<%= _user.<site>.<persontype>.Value %> fee="0"/>
        Else
            Return ErrorPage("No person " & number)
        End If
        Return New XElement("persons", holder).ToString()
    End Function

    ''' <summary>
    ''' An account's rows, as CBTPosition writes them: its open positions and waiting orders after
    ''' a first row (order 0) with its balances; or, closed, its closed and cancelled ones of the
    ''' coverage, newest first: all of them, those of the day anchor (CoverageForwardClosedToday) or
    ''' those from anchor on (CoverageForwardClosedNoTrade). The user's own person number, and "*"
    ''' (all persons, as the account screens offer it), stand for all the accounts the user holds.
    ''' </summary>
    Public Function Positions(accountNumber As String, closed As Boolean, anchor As Date, coverage As BridgeTraderReportCoverages) As String
        Dim account As Account = FindAccount(accountNumber)
        Dim held As IEnumerable(Of Account)
        If accountNumber = _user.@person OrElse accountNumber = "*" Then
            held = Accounts.Values
        ElseIf account IsNot Nothing Then
            held = {account}
        Else
            Return ErrorPage("No account " & accountNumber)
        End If
        Dim page As New CBTAccount.XmlPositions With {.Rows = New List(Of CBTPosition)}
        SyncLock SyncRoot
            If closed Then
                page.Rows.AddRange(held.SelectMany(Function(a) a.Closed).Where(Function(p) coverage = BridgeTraderReportCoverages.CoverageForwardClosedAll OrElse p.order_date >= anchor AndAlso
                    (coverage = BridgeTraderReportCoverages.CoverageForwardClosedNoTrade OrElse p.order_date < anchor.AddDays(1))).OrderByDescending(Function(p) p.order_date))
            Else
                For Each account In held
                    page.Rows.Add(New CBTPosition With {.account_number = CStr(account.Number), .base_currency = account.Currency, .EndBalance = account.Balance,
                        .CreditLine = Market.Num(account.Data, "creditline"), .TotalInitialMargin = Margin(account), .multiplierStr = "1", .isDemoInt = CInt(account.Data.@demo)})
                    page.Rows.AddRange(account.Open)
                Next
            End If
            Return WriteXml(_pageSerializer, page)
        End SyncLock
    End Function

    Private Shared Function WriteXml(serializer As XmlSerializer, value As Object) As String
        Dim names As New XmlSerializerNamespaces
        names.Add("", "")
        Using text As New StringWriter(CultureInfo.InvariantCulture)
            Using writer As XmlWriter = XmlWriter.Create(text, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                serializer.Serialize(writer, value, names)
            End Using
            Return text.ToString()
        End Using
    End Function

    ''' <summary>The margin of the filled open positions: their value at the fill times the account's margin percent.</summary>
    Private Function Margin(account As Account) As Double
        Return account.Open.Where(Function(p) p.status = "F").Sum(Function(p) p.qty * p.contract_size * If(p.txn_type = 0, p.fill_price, p.strike_price) * p.open_exchange_rate) *
            Market.Num(account.Data, "marginpercent") / 100
    End Function

    ''' <summary>
    ''' A report of the list, by its name, as a page. Contract specifications (shows="symbols"): each
    ''' symbol with its contract size, decimals and tenors. A statement: the orders of the person's
    ''' account placed up to the close of the day, from the coverage's start (1m, 3m, 1y, 2y or 5y
    ''' before; other coverages, which the client sends as no code, from the first order); a person
    ''' that is no account is refused.
    ''' </summary>
    Public Function ReportHtml(reportName As String, personNumber As String, day As Date, coverage As String) As String
        Dim body As New XElement("body", <h1><%= reportName %></h1>)
        Dim report As XElement = _data.<report>.FirstOrDefault(Function(r) r.@name = reportName)
        Dim account As Account = FindAccount(personNumber)
        If report Is Nothing Then
            body.Add(<p>No report <%= reportName %></p>)
        ElseIf report.@shows = "symbols" Then
            Dim table As XElement = <table><tr><th>Symbol</th><th>Contract size</th><th>Decimals</th><th>Tenors</th></tr></table>
            For Each symbol As XElement In _data.<symbol>
                table.Add(<tr><td><%= symbol.@ccy1 & "/" & symbol.@ccy2 %></td><td><%= symbol.@contractsize %></td><td><%= symbol.@decimals %></td>
                              <td><%= String.Join(" ", symbol.<settings>.Select(Function(s) s.@days & "D")) %></td></tr>)
            Next
            body.Add(table)
        ElseIf account Is Nothing Then
            body.Add(<p>No account <%= personNumber %></p>)
        Else
            Dim until As Date = day.Date.AddDays(1)
            Dim months As Integer = If(coverage.EndsWith("m"), 1, If(coverage.EndsWith("y"), 12, 0)) * CInt(Val(coverage))
            Dim from As Date = If(months > 0, until.AddMonths(-months), Date.MinValue)
            Dim period As String = If(months > 0, "from " & from.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " ", "") & "to the close of " & day.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            body.Add(<p>Account <%= account.Number %>, <%= account.Data.@firstname %>&#160;<%= account.Data.@lastname %>: orders <%= period %></p>)
            Dim table As XElement = <table><tr><th>Order</th><th>Date</th><th>Symbol</th><th>Side</th><th>Quantity</th><th>Price</th><th>Status</th></tr></table>
            SyncLock SyncRoot
                For Each row As CBTPosition In account.Open.Concat(account.Closed).Where(Function(p) p.order_date >= from AndAlso p.order_date < until).OrderBy(Function(p) p.order_number)
                    table.Add(<tr><td><%= row.order_number %></td><td><%= row.order_date.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) %></td><td><%= If(Prices.Find(row.product)?.Record.SymbolLongName, row.product) %></td>
                                  <td><%= row.buy_sell & row.open_close %></td><td><%= row.qty %></td><td><%= row.fill_price %></td><td><%= row.status %></td></tr>)
                Next
            End SyncLock
            body.Add(table)
        End If
        Return <html><head><title><%= reportName %></title></head><%= body %></html>.ToString()
    End Function

#End Region

#Region "Pushed data"

    ''' <summary>The account list: one element per account, its fields (its group's number among them) as child elements (hidden names).</summary>
    Public Function AccountInfoXml() As String
        Dim list As New XElement("accounts")
        For Each account As Account In Accounts.Values
            list.Add(New XElement(t(Of String)(3464172500UI),
                New XElement(w(Of String)(876101168UI), account.Number), New XElement(w(Of String)(277301700UI), If(_data.<group>.FirstOrDefault(Function(g) g.@accounts.Split(" "c).Contains(CStr(account.Number)))?.@number, "0")),
                New XElement(t(Of String)(1933944500UI), 1), New XElement(v(Of String)(1018246060UI), 1),
                New XElement(v(Of String)(1016551929UI), _user.<site>.<office>.Value), New XElement(w(Of String)(1309757820UI), account.Data.@demo = "1")))
        Next
        Return list.ToString()
    End Function

    ''' <summary>The configuration rows of the data file, by category and tag.</summary>
    Public Function ConfigurationXml() As String
        Dim root As New XElement("configuration")
        For Each category In _data.<config>.GroupBy(Function(c) c.@category)
            Dim rows As New XElement("rowconfigtags", New XAttribute("rowcategory", category.Key))
            For Each row As XElement In category
                rows.Add(<rowconfigtag rowtag=<%= row.@tag %> rowindex="0">
                             <rowconfig as_config_value=<%= row.@value %>>
                                 <personaccount as_person=<%= If(row.@person, "1") %> ac_data_date=<%= Date.UtcNow.ToString("yyyy-MM-dd") %>/>
                             </rowconfig>
                         </rowconfigtag>)
            Next
            root.Add(rows)
        Next
        Return root.ToString()
    End Function

    ''' <summary>The liquidity providers: a row each of seven fields (hidden names).</summary>
    Public Function LiquidityProvidersXml() As String
        Return New XElement("lps", _data.<lp>.Select(Function(lp) New XElement("lp",
            New XElement(PXlcZ("570F764B7B687601"), lp.@id), New XElement(YNlcZ("365D1C103B06"), lp.@name), New XElement(ZvlcZ("0427132F"), 1),
            New XElement(PXlcZ("4225433C7819"), 1), New XElement(qjlcZ("B3EFDB13AFE3"), 0), New XElement(PXlcZ("0F7C7950"), 0),
            New XElement(qjlcZ("49184F542043"), If(lp.@dealerenabled, "0"))))).ToString()
    End Function

    ''' <summary>Turns the dealer's use of a provider's route on or off; the providers' list as it then stands.</summary>
    Public Function UpdateRoute(lpId As String, enabled As String) As String
        SyncLock SyncRoot
            Dim lp As XElement = _data.<lp>.FirstOrDefault(Function(e) e.@id = lpId)
            If lp Is Nothing Then Return ErrorPage("No liquidity provider " & lpId)
            lp.@dealerenabled = If(enabled = "1", "1", "0")
            Return LiquidityProvidersXml()
        End SyncLock
    End Function

    ''' <summary>What each account adds to the spot and option prices of each symbol.</summary>
    Public Function SpreadsXml() As String
        Dim root As New XElement("spreads")
        For Each item As Market.Instrument In Prices.Instruments.Values
            Dim spot As XElement = <SpotSpreadIncrement SpreadNumber="1" Symbol=<%= item.Record.Symbol %>/>
            For Each account As Account In Accounts.Values
                Dim optionSpread As String = account.Data.@optionspread, spotSpread As String = account.Data.@spotspread
                root.Add(<OptionSpreadIncrement><SpreadNumber>1</SpreadNumber><Symbol><%= item.Record.Symbol %></Symbol><AccountNumber><%= account.Number %></AccountNumber>
                             <TxnType>1</TxnType><Ask><%= optionSpread %></Ask><Bid><%= optionSpread %></Bid></OptionSpreadIncrement>)
                spot.Add(<Account AccountNumber=<%= account.Number %> TxnType="0" Ask=<%= spotSpread %> Bid=<%= spotSpread %>/>)
            Next
            root.Add(spot)
        Next
        Return root.ToString()
    End Function

#End Region

#Region "Orders"

    ''' <summary>
    ''' Carries out the orders of one request; returns the reply (root/orderresult, one per order)
    ''' and adds the order numbers it changed to changed, by account.
    ''' </summary>
    Public Function Execute(orders As IOrders, changed As Dictionary(Of Integer, List(Of Long))) As XElement
        Dim reply As New XElement("root")
        SyncLock SyncRoot
            Dim group As IOrdersGroupOpen = TryCast(orders, IOrdersGroupOpen)
            Dim members As String() = If(group Is Nothing, Nothing, _data.<group>.Where(Function(g) g.@number = group.GroupNumber).Select(Function(g) g.@accounts.Split(" "c)).FirstOrDefault())
            Dim groupOrder As Long = If(group Is Nothing, 0, NextOrder())
            For Each order As IOrder In orders
                Dim result As XElement
                Try
                    If group IsNot Nothing AndAlso Not If(members, {}).Contains(DirectCast(order, IOrderOpen).PersonNumber) Then
                        result = Refused(order, "No account " & DirectCast(order, IOrderOpen).PersonNumber & " in group " & group.GroupNumber)
                    ElseIf TypeOf order Is IOrderOpen Then
                        result = Open(DirectCast(order, IOrderOpen), changed, groupOrder)
                    ElseIf TypeOf order Is IOrderClose Then
                        result = Close(DirectCast(order, IOrderClose), changed)
                    ElseIf TypeOf order Is IOrderCancel Then
                        result = Cancel(DirectCast(order, IOrderCancel), changed)
                    Else
                        result = Refused(order, "The server takes no " & order.GetType().Name)
                    End If
                Catch ex As Exception
                    result = Refused(order, ex.Message)
                End Try
                reply.Add(result)
            Next
        End SyncLock
        Return reply
    End Function

    Private Function Open(order As IOrderOpen, changed As Dictionary(Of Integer, List(Of Long)), groupOrder As Long) As XElement
        Dim account As Account = FindAccount(order.PersonNumber)
        If account Is Nothing Then Return Refused(order, "No account " & order.PersonNumber)
        Dim item As Market.Instrument = Prices.Find(order.Symbol)
        If item Is Nothing Then Return Refused(order, "No symbol " & order.Symbol)
        Dim most As Integer = CInt(_user.<site>.<maxorderquantity>.Value)
        If order.Quantity <= 0 OrElse order.Quantity > most Then Return Refused(order, "The quantity is not from 1 to " & most, ConfigBadValue)
        Dim row As New CBTPosition With {.account_number = CStr(account.Number), .product = item.Record.SymbolLongName, .base_currency = account.Currency,
            .order_number = NextOrder(), .client_order_id = order.ClientOrderID, .buy_sell = If(order.BuyIndicator = BridgeTraderBuyIndicator.Sell, "S", "B"),
            .open_close = "O", .status = "P", .qty = order.Quantity, .contract_size = If(order.ContractSizeOverride, item.ContractSize),
            .requested_price = order.RequestedPrice, .group_order_number = groupOrder, .order_date = Date.UtcNow, .orderTypeStr = PositionType(order.OrderType, order.TimeInForce)}
        Dim price As Double = MarketPrice(item, row.isBuy)
        If TypeOf order Is IOrderOpenOption Then
            Dim opt As IOrderOpenOption = DirectCast(order, IOrderOpenOption)
            If Not order.RequestedPrice.HasValue Then Return Refused(order, "An option order needs its premium as its requested price")
            row.txn_type = BridgeTraderTxnTypes.OptionTrade
            row.option_type = opt.OptionType
            row.strike_price = opt.Strike
            row.option_strategy = If(opt.Strategy = OptionStrategies.None, OptionStrategies.Vanilla, opt.Strategy)
            row.expireDateStr = opt.ExpireDate.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
            Fill(account, item, row, order.RequestedPrice.Value)
        ElseIf order.OrderType = BridgeTraderOrderType.MARKET OrElse (order.OrderType = BridgeTraderOrderType.LIMIT AndAlso Reached(row, price)) Then
            Fill(account, item, row, price)
        End If
        account.Open.Add(row)
        Note(changed, account, row.order_number)
        _ifDone(row.order_number) = order
        If row.isFilled Then PlaceContingent(account, row, changed)
        Return Result(order, row, If(row.isFilled, "Filled", "Waiting"), row.order_number, 0)
    End Function

    Private Function Close(order As IOrderClose, changed As Dictionary(Of Integer, List(Of Long))) As XElement
        Dim account As Account = Nothing
        Dim position As CBTPosition = Find(order.OpenTransactionNumber, "F", account)
        If position Is Nothing Then Return Refused(order, "No open position " & order.OpenTransactionNumber)
        Dim item As Market.Instrument = Prices.Find(position.product)
        Dim quantity As Long = Math.Min(position.qty, order.Quantity.GetValueOrDefault(CInt(position.qty)))
        Dim price As Double
        If position.isOption Then
            If Not order.RequestedPrice.HasValue Then Return Refused(order, "Closing an option needs its premium as its requested price")
            price = order.RequestedPrice.Value
        Else
            price = MarketPrice(item, Not position.isBuy)
        End If
        Dim closing As CBTPosition = Copy(position)
        closing.order_number = NextOrder()
        closing.client_order_id = order.ClientOrderID
        closing.qty = quantity
        closing.order_date = Date.UtcNow
        closing.orderTypeStr = BridgeTraderPositionType.Market.ToString()
        Settle(account, item, position, closing, price, changed)
        Return Result(order, closing, "Closed", closing.order_number, position.order_number)
    End Function

    ''' <summary>
    ''' Closes a filled position, or the closing row's quantity of it, at price: the row's profit goes
    ''' to the balance; a position closed whole leaves Open with its contingent orders cancelled.
    ''' </summary>
    Private Sub Settle(account As Account, item As Market.Instrument, position As CBTPosition, closing As CBTPosition, price As Double, changed As Dictionary(Of Integer, List(Of Long)))
        closing.open_close = "C"
        closing.buy_sell = position.buy_sell
        Fill(account, item, closing, price)
        closing.open_filled = position.open_filled
        closing.pnl_amount = position.PriceChange(position.fill_price, price) * closing.qty * position.contract_size * closing.open_exchange_rate
        If Not position.isOption Then account.Balance += closing.pnl_amount
        If closing.qty = position.qty Then
            account.Open.Remove(position)
            account.Closed.Add(position)
            For Each other As CBTPosition In account.Open.Where(Function(p) p.isPending AndAlso p.position_number = position.order_number).ToList()
                other.status = "C"
                account.Open.Remove(other)
                account.Closed.Add(other)
                Note(changed, account, other.order_number)
            Next
        Else
            position.qty -= closing.qty
        End If
        account.Closed.Add(closing)
        Note(changed, account, position.order_number)
    End Sub

    ''' <summary>
    ''' The position type of an order type and time in force as 002 names it; a stop, which 002's own
    ''' link refuses to send, is the stop position a market-if-touched order gives.
    ''' </summary>
    Private Shared Function PositionType(type As BridgeTraderOrderType, timeInForce As BridgeTraderTimeInForce) As String
        Return If(type = BridgeTraderOrderType.Stop, BridgeTraderPositionType.StopGTC, modBridgeTraderHelper.gpt(type, timeInForce)).ToString()
    End Function

    ''' <summary>The filled order's contingent stop and limit, as waiting orders.</summary>
    Private Sub PlaceContingent(account As Account, row As CBTPosition, changed As Dictionary(Of Integer, List(Of Long)))
        Dim order As IOrderOpen = Nothing
        If Not _ifDone.TryGetValue(row.order_number, order) Then Return
        _ifDone.Remove(row.order_number)
        Wait(account, row, order.ContingentStop, BridgeTraderOrderType.Stop, changed)
        Wait(account, row, order.ContingentLimit, BridgeTraderOrderType.Limit, changed)
    End Sub

    ''' <summary>
    ''' A contingent order of a filled row, when it has a price: a waiting order of the other side
    ''' that closes the row (its position number is the row's order number).
    ''' </summary>
    Private Sub Wait(account As Account, row As CBTPosition, contingent As IOrderContingent, type As BridgeTraderOrderType, changed As Dictionary(Of Integer, List(Of Long)))
        If contingent Is Nothing OrElse contingent.RequestedPrice.GetValueOrDefault() <= 0 Then Return
        Dim waiting As CBTPosition = Copy(row)
        waiting.order_number = NextOrder()
        waiting.position_number = row.order_number
        waiting.buy_sell = If(row.isBuy, "S", "B")
        waiting.status = "P"
        waiting.fill_price = 0
        waiting.open_filled = 0
        waiting.requested_price = contingent.RequestedPrice
        waiting.order_date = Date.UtcNow
        waiting.orderTypeStr = PositionType(type, contingent.TimeInForce)
        account.Open.Add(waiting)
        Note(changed, account, waiting.order_number)
    End Sub

    Private Function Cancel(order As IOrderCancel, changed As Dictionary(Of Integer, List(Of Long))) As XElement
        Dim account As Account = Nothing
        Dim waiting As CBTPosition = Find(order.OpenTransactionNumber, "P", account)
        If waiting Is Nothing Then Return Refused(order, "No waiting order " & order.OpenTransactionNumber)
        waiting.status = "C"
        account.Open.Remove(waiting)
        account.Closed.Add(waiting)
        _ifDone.Remove(waiting.order_number)
        Note(changed, account, waiting.order_number)
        Return Result(order, waiting, "Cancelled", waiting.order_number, 0)
    End Function

    ''' <summary>Fills the waiting limit and stop orders the new price reaches.</summary>
    Private Sub FillWaitingOrders(record As FxBPricesInterfaces.PriceRecord)
        Dim changed As New Dictionary(Of Integer, List(Of Long))
        SyncLock SyncRoot
            For Each account As Account In Accounts.Values
                For Each row As CBTPosition In account.Open.Where(Function(p) p.isPending AndAlso p.product = record.SymbolLongName AndAlso (p.orderTypeStr.StartsWith("Limit") OrElse p.orderTypeStr.StartsWith("Stop"))).ToList()
                    Dim item As Market.Instrument = Prices.Find(row.product)
                    Dim price As Double = MarketPrice(item, row.isBuy)
                    If row.isPending AndAlso Reached(row, price) Then
                        Dim position As CBTPosition = account.Open.FirstOrDefault(Function(p) p.isFilled AndAlso p.order_number = row.position_number)
                        If position IsNot Nothing Then
                            account.Open.Remove(row)
                            row.qty = Math.Min(row.qty, position.qty)
                            Settle(account, item, position, row, price, changed)
                        Else
                            Fill(account, item, row, price)
                            Note(changed, account, row.order_number)
                            PlaceContingent(account, row, changed)
                        End If
                    End If
                Next
            Next
        End SyncLock
        If changed.Count > 0 Then RaiseEvent OrdersFilled(changed)
    End Sub

    ''' <summary>A buy limit at or above the price, a sell limit at or below it; a stop the other way round.</summary>
    Private Shared Function Reached(row As CBTPosition, price As Double) As Boolean
        If Not row.requested_price.HasValue Then Return False
        Return If(row.isBuy Xor row.orderTypeStr.StartsWith("Stop"), price <= row.requested_price.Value, price >= row.requested_price.Value)
    End Function

    ''' <summary>What the market pays: the ask to a buyer, the bid to a seller.</summary>
    Private Shared Function MarketPrice(item As Market.Instrument, buy As Boolean) As Double
        SyncLock item
            Return If(buy, item.Ask, item.Bid)
        End SyncLock
    End Function

    ''' <summary>
    ''' Fills a row at price. Its amounts are in the account's currency: the quote currency turned at
    ''' the fill when the account's currency is the pair's first; an option's premium is paid or
    ''' received at once, so its premiums alone make its profit when it is closed.
    ''' </summary>
    Private Shared Sub Fill(account As Account, item As Market.Instrument, row As CBTPosition, price As Double)
        row.status = "F"
        row.fill_price = price
        row.open_filled = price
        SyncLock item
            row.underlying_spot_price = (item.Bid + item.Ask) / 2
        End SyncLock
        row.open_exchange_rate = If(item.Record.CCY2 = account.Currency, 1, If(item.Record.CCY1 = account.Currency, 1 / row.underlying_spot_price, 1))
        row.close_exchange_rate = row.open_exchange_rate
        If row.isOption Then
            row.cost = row.CashPnL(price, row.open_exchange_rate, row.qty)
            account.Balance += row.cost
        End If
    End Sub

    ''' <summary>A row of the user's accounts by its order number and status, and its account.</summary>
    Private Function Find(orderNumber As String, status As String, ByRef account As Account) As CBTPosition
        Dim number As Long
        If Not Long.TryParse(orderNumber, number) Then Return Nothing
        For Each candidate As Account In Accounts.Values
            Dim row As CBTPosition = candidate.Open.FirstOrDefault(Function(p) p.order_number = number AndAlso p.status = status)
            If row IsNot Nothing Then
                account = candidate
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The account of a number; Nothing when the text is no account's number.</summary>
    Private Function FindAccount(number As String) As Account
        Dim key As Integer
        Dim account As Account = Nothing
        If Integer.TryParse(number, key) Then Accounts.TryGetValue(key, account)
        Return account
    End Function

    Private Function Copy(row As CBTPosition) As CBTPosition
        Return DirectCast(_rowSerializer.Deserialize(New StringReader(WriteXml(_rowSerializer, row))), CBTPosition)
    End Function

    Private Function NextOrder() As Long
        _lastOrder += 1
        Return _lastOrder
    End Function

    Private Shared Sub Note(changed As Dictionary(Of Integer, List(Of Long)), account As Account, orderNumber As Long)
        If Not changed.ContainsKey(account.Number) Then changed(account.Number) = New List(Of Long)
        changed(account.Number).Add(orderNumber)
    End Sub

    Private Function Result(order As IOrder, row As CBTPosition, text As String, transaction As Long, openOrder As Long) As XElement
        Return <orderresult>
                   <activity_success>1</activity_success>
                   <activity_success_text><%= text %></activity_success_text>
                   <processedind><%= CInt(If(row.isCancelled, BridgeTraderProcessIndicator.ProcessOrderCancel, If(row.isClose, BridgeTraderProcessIndicator.ProcessCloseComplete, BridgeTraderProcessIndicator.ProcessCashComplete))) %></processedind>
                   <transaction_number><%= transaction %></transaction_number>
                   <open_order_number><%= openOrder %></open_order_number>
                   <settled_price><%= row.fill_price %></settled_price>
                   <person_number><%= row.account_number %></person_number>
                   <currency_symbol><%= Prices.Find(row.product).Record.SymbolLongName %></currency_symbol>
                   <buyind><%= CInt(If(row.isBuy Xor row.isClose, BridgeTraderBuyIndicator.Buy, BridgeTraderBuyIndicator.Sell)) %></buyind>
                   <client_order_id><%= order.ClientOrderID %></client_order_id>
               </orderresult>
    End Function

    Private Shared Function Refused(order As IOrder, text As String, Optional code As Integer = 0) As XElement
        Return <orderresult>
                   <activity_success><%= code %></activity_success>
                   <activity_success_text><%= text %></activity_success_text>
                   <client_order_id><%= order.ClientOrderID %></client_order_id>
               </orderresult>
    End Function

#End Region

End Class
