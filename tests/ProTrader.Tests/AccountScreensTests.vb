Imports System.IO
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
        Inherits MarshalByRefObject

        Private _main As PTFormMain

        Public Sub Start()
            config.PTConfiguration.DataFolder = Path.Combine(Path.GetTempPath(), "pt-accounts-" & Guid.NewGuid().ToString("N"))
            ProTrader.Main.Main.config = config.PTConfiguration.Load()
            ProTrader.Main.Main.Strings = New Strings.PTStrings(config.PTConfiguration.SettingsFolder, "en")
            ProTrader.Main.Main.workspace = workspace.PTWorkspace.Load(ProTrader.Main.Main.config.userWorkspaceFile, ProTrader.Main.Main.config.defaultStylesFile)
            ProTrader.Main.Main.ptApplication = New PTApplication
            ProTrader.Main.Main.ptApplication.Login("trader", "trader1")
            WaitFor(Function() ProTrader.Main.Main.ptApplication.CurrentAccountList.Count > 0)
            _main = New PTFormMain
            ProTrader.Main.Main.mainForm = _main
            _main.Show()
            Application.DoEvents()
        End Sub

        Public Sub [Stop]()
            _main.Close()
            ProTrader.Main.Main.ptApplication.Logoff()
        End Sub

        ''' <summary>Clicks the item of the main window's menu that has the text of the key.</summary>
        Private Sub ClickMenu(ByVal key As String)
            Dim text As String = ProTrader.Main.Main.Strings.GetValue(key)
            Dim item As ToolStripMenuItem = _main.MainFormMenuStrip.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.OfType(Of ToolStripMenuItem)()).First(Function(i) i.Text = text)
            Assert.True(item.Enabled, key)
            item.PerformClick()
            Application.DoEvents()
        End Sub

        ''' <summary>The first control of the type in the program's windows, docked or floating.</summary>
        Private Shared Function Find(Of T As Control)() As T
            Return Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) New Control() {f}.Concat(All(f))).OfType(Of T)().FirstOrDefault()
        End Function

        Private Shared Function All(ByVal parent As Control) As IEnumerable(Of Control)
            Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) New Control() {c}.Concat(All(c)))
        End Function

        Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
            Dim until As Date = Date.UtcNow.AddSeconds(30)
            Do Until condition() OrElse Date.UtcNow > until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
        End Sub

        ''' <summary>The cells of the row, empty where a cell is, between spaces.</summary>
        Private Shared Function Cells(ByVal row As PTGridRow, ByVal ParamArray columns As String()) As String
            Return String.Join(" ", columns.Select(Function(c) Convert.ToString(DirectCast(row(c), PTGridCell).Value, Globalization.CultureInfo.InvariantCulture)))
        End Function

        Private Shared Function Rows(ByVal view As PTGridDEBandedGridViewBase) As PTGridTable
            Return view.DataQueryRows("")
        End Function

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
        ''' <summary>
        ''' A ticket opened from a quote as the quote grids open it: buys lots of the symbol for the
        ''' account, then gives the ticket's status.
        ''' </summary>
        Public Function BuyFromTicket(ByVal symbol As String, ByVal account As String, ByVal lots As Integer) As String
            Dim ticket As IOrderForm = _main.GetOrderForm()
            ticket.InitializeForm(Models.PTOrderOperationType.ptOp_Trade, Models.Application.ApplicationModel.SymbolShortName(symbol), 0, Nothing, FxBPricesInterfaces.fxbOptionType.fxbNone, 0, "")
            ticket.DisplayForm()
            Dim form As PTFormOrder = CType(ticket, PTFormOrder)
            WaitFor(Function() form.ButtonBuy.Enabled)
            form.AccountSelector.AccountManager.SelectedPerson = account
            form.NumericUpDownSize.Value = lots
            form.ButtonBuy.PerformClick()
            WaitFor(Function() form.LabelStatus.Text.Contains("("))
            Return form.LabelStatus.Text
        End Function

        ''' <summary>Open positions opened from the menu: each row's account, product, side, quantity and status.</summary>
        Public Function OpenPositionsRows() As String()
            ClickMenu("title.open.positions")
            Dim positions As PTFormOpenPositions = Find(Of PTFormOpenPositions)()
            WaitFor(Function() Rows(positions.PTOpenPositionsGridView).Count > 0)
            Return Rows(positions.PTOpenPositionsGridView).Select(Function(r) Cells(r, "col.account", "col.product", "col.buy.or.sell", "col.quantity", "col.status")).ToArray()
        End Function
    End Class

    <Fact>
    Public Sub AccountsShowsEachAccountsBalanceAndMargin()
        Dim program As Program = _standIn.InClientDomain(Of Program)()
        program.Start()
        Try
            Dim shownAndGiven As String()() = program.AccountsRows()
            Assert.Equal({"1001", "1002"}, shownAndGiven(0).Select(Function(r) r.Split(" "c)(0)))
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
            Assert.Contains("1001 EUR/USD lbl.order.buy 2 lbl.order.status.open", program.OpenPositionsRows())
        Finally
            program.Stop()
        End Try
    End Sub

End Class
