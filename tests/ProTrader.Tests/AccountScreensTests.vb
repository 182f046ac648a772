Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' The account screens and the order ticket as the program joins them, against the stand-in
''' trading server: the application logged in, the main window open, each screen opened from it.
''' </summary>
Public Class AccountScreensTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program started as Sub Main starts it, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        ''' <summary>The program closed (its main window saves the workspace) and started again.</summary>
        Public Sub Restart()
            [Stop]()
            Launch()
        End Sub

        ''' <summary>
        ''' Accounts opened from the menu: each row's account, balance and required margin, then
        ''' the same of each balance the trading link gives for the user.
        ''' </summary>
        Public Function AccountsRows() As String()()
            ClickMenu("title.accounts")
            Dim accounts As PTFormAccounts = Find(Of PTFormAccounts)()
            Dim balances As IEnumerable(Of IBTAccountBalanceInfo) = ProTrader.Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID).Balances().Cast(Of IBTAccountBalanceInfo)()
            WaitFor(Function() Rows(accounts.PTAccountGridView).Count = balances.Count())
            Return {Rows(accounts.PTAccountGridView).Select(Function(r) Cells(r, "col.account", "col.balance", "col.required.margin")).OrderBy(Function(r) r).ToArray(),
                    balances.Select(Function(b) String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", b.AccountNumber, b.EndBalance, b.InitialMargin)).OrderBy(Function(r) r).ToArray()}
        End Function

        ''' <summary>The person list of the ticket BuyFromTicket opened last.</summary>
        Public Property TicketPersons As String()

        ''' <summary>
        ''' A ticket opened from a quote as the quote grids open it: buys lots of the symbol for the
        ''' account (with the size button of that label, if any), of the order type chosen (the ticket
        ''' puts in the requested price), with its contingent stop and limit if asked; then gives the
        ''' ticket's status and whether it offers Sell.
        ''' </summary>
        Public Function BuyFromTicket(ByVal symbol As String, ByVal account As String, ByVal lots As Integer, Optional ByVal type As BridgeTraderOrderType = BridgeTraderOrderType.MARKET, Optional ByVal ifDone As Boolean = False) As String
            Dim ticket As IOrderForm = _main.GetOrderForm()
            ticket.InitializeForm(Models.PTOrderOperationType.ptOp_Trade, Models.Application.ApplicationModel.SymbolShortName(symbol), 0, Nothing, FxBPricesInterfaces.fxbOptionType.fxbNone, 0, "")
            ticket.DisplayForm()
            Dim form As PTFormOrder = CType(ticket, PTFormOrder)
            WaitFor(Function() form.ButtonBuy.Enabled)
            TicketPersons = form.AccountSelector.cboPersons.Items.Cast(Of String)().ToArray()
            form.AccountSelector.AccountManager.SelectedPerson = account
            Dim sizeButton As RadioButton = {form.RadioButtonOne, form.RadioButtonTen, form.RadioButtonHundred}.FirstOrDefault(Function(b) b.Text = CStr(lots))
            If sizeButton IsNot Nothing Then sizeButton.PerformClick() Else form.NumericUpDownSize.Value = lots
            For Each box As CheckBox In {form.CheckBoxContingent, form.CheckBoxContingentStop, form.CheckBoxContingentLimit}
                box.Checked = ifDone
            Next
            ' Choosing a type works out the contingent prices: a market order's after another type was chosen.
            Dim types As List(Of BridgeTraderOrderType) = form.cboOrderType.Items.Cast(Of Models.PTListItem(Of BridgeTraderOrderType))().Select(Function(i) i.valueObject).ToList()
            If ifDone Then form.cboOrderType.SelectedIndex = types.IndexOf(BridgeTraderOrderType.Stop)
            form.cboOrderType.SelectedIndex = types.IndexOf(type)
            form.ButtonBuy.PerformClick()
            WaitFor(Function() form.LabelStatus.Text.Contains("("))
            Return form.LabelStatus.Text & " Sell " & WaitFor(Function() form.ButtonSell.Enabled)
        End Function

        ''' <summary>
        ''' Open positions opened from the menu, once a row holds the text shown: each row's order
        ''' number, account, product, side, quantity and status.
        ''' </summary>
        Public Function OpenPositionsRows(Optional ByVal shown As String = "") As String()
            ClickMenu("title.open.positions")
            Dim positions As PTFormOpenPositions = Find(Of PTFormOpenPositions)()
            Dim cellsOf As Func(Of String()) = Function() Rows(positions.PTOpenPositionsGridView).Select(Function(r) Cells(r, "col.order.number", "col.account", "col.product", "col.buy.or.sell", "col.quantity", "col.status")).ToArray()
            WaitFor(Function() cellsOf().Any(Function(r) r.Contains(shown)))
            Return cellsOf()
        End Function

        ''' <summary>
        ''' Open positions opened from the menu: the order's filled price, offset and unrealised P/L
        ''' once shown, then the same once the quotes moved its offset.
        ''' </summary>
        Public Function PnLAsThePriceMoves(ByVal orderNumber As Integer) As Double()()
            ClickMenu("title.open.positions")
            Dim view As PTGridDEView = Find(Of PTFormOpenPositions)().PTOpenPositionsGridView
            Dim shown As Func(Of Double()) = Function() Rows(view).Where(Function(r) CInt(DirectCast(r("col.order.number"), PTGridCell).Value) = orderNumber).Select(
                Function(r) {"col.filled", "col.offset", "col.unrealised.pl"}.Select(Function(c) Convert.ToDouble(If(TypeOf DirectCast(r(c), PTGridCell).Value Is DBNull, Double.NaN, DirectCast(r(c), PTGridCell).Value))).ToArray()).FirstOrDefault()
            WaitFor(Function() shown() IsNot Nothing AndAlso Not Double.IsNaN(shown()(2)))
            Dim before As Double() = shown()
            WaitFor(Function() shown()(1) <> before(1))
            Return {before, shown()}
        End Function

        ''' <summary>
        ''' Open positions opened from the menu; the order's row double-clicked as the grid hands it
        ''' on, which opens the ticket on its position; the ticket's side sent (a buy is closed by a
        ''' sell). Gives the ticket's status and whether the window still lists the order.
        ''' </summary>
        Public Function CloseFromOpenPositions(ByVal orderNumber As Integer) As String()
            ClickMenu("title.open.positions")
            Dim positions As PTFormOpenPositions = Find(Of PTFormOpenPositions)()
            Dim view As PTGridDEView = positions.PTOpenPositionsGridView
            WaitFor(Function() Listed(view, orderNumber))
            Dim handle As Integer = Enumerable.Range(0, view.RowCount).Select(Function(i) view.GetRowHandle(i)).First(Function(h) CInt(view.GetDataRow(h)("col.order.number")) = orderNumber)
            view.OnDoubleClickRowCell(New PTGridDEBandedGridViewBase.rowCellClickArgs With {.Row = view.GetDataRow(handle)})
            Application.DoEvents()
            Dim ticket As PTFormOrderTicketView = Find(Of PTFormOrderTicketView)()
            WaitFor(Function() ticket.ButtonSell.Enabled)
            ticket.ButtonSell.PerformClick()
            WaitFor(Function() ticket.LabelStatus.Text.Contains("("))
            WaitFor(Function() Not Listed(view, orderNumber))
            Return {ticket.LabelStatus.Text, CStr(Listed(view, orderNumber))}
        End Function

        ''' <summary>
        ''' A lot of EUR/USD bought for the user's group (accounts 1001 and 1002) as the group ticket
        ''' sends it; Open positions opened from the menu, a filled row of the group double-clicked,
        ''' which opens the group ticket on it; its sell sent. The accounts it lists with their
        ''' status, how many filled rows of a group Open positions then lists, and the ticket's status line.
        ''' </summary>
        Public Function CloseGroupFromOpenPositions() As String()
            Dim trading As PTApplication = ProTrader.Main.Main.ptApplication
            Call New PTOrder(trading).OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.MARKET, BridgeTraderTimeInForce.None, Models.Application.ApplicationModel.SymbolShortName("EUR/USD"), 0, 1, 0, 0,
                BridgeTraderOptionType.NotOption, Date.MinValue, -1, trading.GroupNumber(), {1001L, 1002L}.Select(Function(a) New PTOrder.orderInputs With {.person_number = a}).ToList(),
                BridgeTraderTimeInForce.None, 0, BridgeTraderTimeInForce.None, 0, Nothing, FxBPricesInterfaces.HedgeType.None, False)
            ClickMenu("title.open.positions")
            Dim view As PTGridDEView = Find(Of PTFormOpenPositions)().PTOpenPositionsGridView
            Dim group As Func(Of DataRow()) = Function() Enumerable.Range(0, view.RowCount).Select(Function(i) view.GetDataRow(view.GetRowHandle(i))).Where(
                Function(r) CType(r("pos"), IBTOpenPosition).GroupOrderNumber <> 0 AndAlso CType(r("pos"), IBTOpenPosition).isFilled).ToArray()
            WaitFor(Function() group().Length = 2)
            view.OnDoubleClickRowCell(New PTGridDEBandedGridViewBase.rowCellClickArgs With {.Row = group()(0)})
            Application.DoEvents()
            Dim ticket As PTFormGroupOrder = Find(Of PTFormGroupOrder)()
            WaitFor(Function() ticket.ButtonSell.Enabled)
            ticket.ButtonSell.PerformClick()
            WaitFor(Function() group().Length = 0)
            Return Rows(CType(ticket.PtGridDE.MainView, PTGridDEView)).Select(Function(r) Cells(r, "col.account", "col.status")).Concat({CStr(group().Length), ticket.LabelStatus.Text}).ToArray()
        End Function

        Private Shared Function Listed(ByVal view As PTGridDEView, ByVal orderNumber As Integer) As Boolean
            Return Rows(view).Any(Function(r) CInt(DirectCast(r("col.order.number"), PTGridCell).Value) = orderNumber)
        End Function

        ''' <summary>Opens the four account screens from the menu, as windows of the workspace.</summary>
        Public Sub OpenAccountScreens()
            For Each key As String In {"title.accounts", "title.account.summary", "title.open.positions", "title.close.cancelled.positions"}
                ClickMenu(key)
            Next
        End Sub

        ''' <summary>The screens the workspace opened (their form's name), and the number of rows Accounts then shows.</summary>
        Public Function RestoredScreens() As String()
            WaitFor(Function() Find(Of PTFormAccounts)() IsNot Nothing AndAlso Rows(Find(Of PTFormAccounts)().PTAccountGridView).Count > 0)
            Dim screens As IEnumerable(Of String) = All().OfType(Of PTForm)().Distinct().Select(Function(f) f.GetType().Name).OrderBy(Function(n) n)
            Return screens.Concat({CStr(Rows(Find(Of PTFormAccounts)().PTAccountGridView).Count)}).ToArray()
        End Function

        ''' <summary>Places count buy limit orders of EUR/USD far under the market on the account, then cancels the account's waiting orders.</summary>
        Public Sub CancelLimitOrders(ByVal account As String, ByVal count As Integer)
            Dim trading As PTApplication = ProTrader.Main.Main.ptApplication
            Dim order As New PTOrder(trading)
            For i As Integer = 1 To count
                order.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.LIMIT, BridgeTraderTimeInForce.GTC, Models.Application.ApplicationModel.SymbolShortName("EUR/USD"), 0.5, 1, CLng(account), 0,
                    BridgeTraderOptionType.NotOption, Date.MinValue, -1, Nothing, FxBPricesInterfaces.HedgeType.None, False)
            Next
            Dim rows As IBTAccount = trading.bridgeTrader.Accounts.GetAccount(account)
            rows.Reload()
            For Each waiting As IBTOpenPosition In rows.OpenPositions().Cast(Of IBTOpenPosition)().Where(Function(p) p.isPending).ToArray()
                order.CancelOrder(waiting, 0, Nothing, Nothing)
            Next
        End Sub

        ''' <summary>
        ''' Closed and cancelled positions opened from the menu, then updated for each person picked in
        ''' turn ("*": all persons) once its rows show: each row's order number, account, side,
        ''' quantity and status.
        ''' </summary>
        Public Function ClosedRows(ByVal ParamArray persons As String()) As String()
            ClickMenu("title.close.cancelled.positions")
            Dim closed As PTFormClosedCancelledPositions = Find(Of PTFormClosedCancelledPositions)()
            Dim cellsOf As Func(Of String()) = Function() Rows(closed.PTClosedPositionsGridView).Select(Function(r) Cells(r, "col.order.number", "col.account", "col.buy.or.sell", "col.quantity", "col.status")).ToArray()
            Dim accounts As Func(Of String()) = Function() cellsOf().Select(Function(r) r.Split(" "c)(1)).Distinct().ToArray()
            WaitFor(Function() cellsOf().Length > 0)
            For Each person As String In persons
                closed.AccountSelector.AccountManager.SelectedPerson = person
                closed.ButtonUpdate.PerformClick()
                WaitFor(Function() If(person = "*", {"1001", "1002"}.All(Function(a) accounts().Contains(a)), accounts().SequenceEqual({person})))
            Next
            Return cellsOf()
        End Function
    End Class

    <Fact>
    Public Sub AccountsShowsEachAccountsBalanceAndMargin()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            Dim shownAndGiven As String()() = program.AccountsRows()
            Assert.Equal({"100", "1001", "1002"}, shownAndGiven(0).Select(Function(r) r.Split(" "c)(0)))
            Assert.Equal(shownAndGiven(1), shownAndGiven(0))
        Finally
            program.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ATicketFromAQuotePlacesASpotOrderThatShowsInOpenPositions()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            Assert.Contains("Processed", program.BuyFromTicket("EUR/USD", "1001", 2))
            Assert.Equal({"100", "1001", "1002"}, program.TicketPersons)
            Assert.Contains(program.OpenPositionsRows(), Function(r) r.EndsWith(" 1001 EUR/USD lbl.order.buy 2 lbl.order.status.open"))
        Finally
            program.Stop()
        End Try
    End Sub

    ''' <summary>3 lots of USD/JPY bought: the P/L moves with the offset, in the account's dollars, (offset - filled) * 300000 / offset.</summary>
    <Fact>
    Public Sub OpenPositionsPnLFollowsThePriceInTheAccountsCurrency()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            Dim bought As String = program.BuyFromTicket("USD/JPY", "1002", 3)
            Dim shown As Double()() = program.PnLAsThePriceMoves(CInt(bought.Split("("c, ")"c)(1)))
            Assert.NotEqual(shown(0)(2), shown(1)(2))
            For Each row As Double() In shown
                Assert.InRange(row(2), (row(1) - row(0)) * 300000 / row(1) - 1, (row(1) - row(0)) * 300000 / row(1) + 1)
            Next
        Finally
            program.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ATicketsLimitAndStopOrdersWaitAndAnIfDoneOrderPlacesItsContingentOrders()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            For Each type As BridgeTraderOrderType In {BridgeTraderOrderType.Limit, BridgeTraderOrderType.Stop}
                Dim placed As String = program.BuyFromTicket("GBP/USD", "1002", 1, type)
                Dim number As String = placed.Split("("c, ")"c)(1) & " 1002 "
                Assert.EndsWith("Sell True", placed)
                Assert.Contains(program.OpenPositionsRows(number), Function(r) r.StartsWith(number) AndAlso r.EndsWith(" lbl.order.buy 1 lbl.order.status.pending"))
            Next
            Assert.Contains("Processed", program.BuyFromTicket("GBP/USD", "1002", 10, BridgeTraderOrderType.Market, True))
            Dim contingent As String = " lbl.order.sell 10 lbl.order.status.pending"
            Assert.Equal(2, program.OpenPositionsRows(contingent).Count(Function(r) r.EndsWith(contingent)))
        Finally
            program.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingAPositionFromOpenPositionsMovesItToClosedAndCancelledPositions()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            Dim bought As String = program.BuyFromTicket("USD/JPY", "1002", 1)
            Dim orderNumber As Integer = CInt(bought.Split("("c, ")"c)(1))
            Dim statusAndListed As String() = program.CloseFromOpenPositions(orderNumber)
            Assert.Contains("Processed", statusAndListed(0))
            Assert.Equal("False", statusAndListed(1))
            program.CancelLimitOrders("1001", 12)
            Dim closedRows As String() = program.ClosedRows("1002", "*")
            Assert.Contains(orderNumber & " 1002 lbl.order.buy 1 lbl.order.status.closed", closedRows)
            Assert.True(closedRows.Count(Function(r) r.Contains(" 1001 lbl.order.buy 1 lbl.order.status.cancelled")) >= 12)
        Finally
            program.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AGroupPositionIsClosedFromOpenPositionsOnEachAccountOfTheGroup()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            Assert.Equal({"1001 Processed", "1002 Processed", "0", "Processed"}, program.CloseGroupFromOpenPositions())
        Finally
            program.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AWorkspaceSavedWithTheAccountScreensOpenRestoresThem()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            program.OpenAccountScreens()
            program.Restart()
            Assert.Equal({"PTFormAccounts", "PTFormAccountSummary", "PTFormClosedCancelledPositions", "PTFormOpenPositions", "3"}, program.RestoredScreens())
        Finally
            program.Stop()
        End Try
    End Sub

End Class
