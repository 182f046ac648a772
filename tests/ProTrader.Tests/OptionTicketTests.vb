Imports System.IO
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
        Inherits MarshalByRefObject

        Private _main As PTFormMain

        Private Sub Start()
            config.PTConfiguration.DataFolder = Path.Combine(Path.GetTempPath(), "pt-optionticket-" & Guid.NewGuid().ToString("N"))
            ProTrader.Main.Main.config = config.PTConfiguration.Load()
            ProTrader.Main.Main.Strings = New Strings.PTStrings(config.PTConfiguration.SettingsFolder, "en")
            ProTrader.Main.Main.workspace = workspace.PTWorkspace.Load(ProTrader.Main.Main.config.userWorkspaceFile, ProTrader.Main.Main.config.defaultStylesFile)
            ProTrader.Main.Main.ptApplication = New Base.PTApplication
            ProTrader.Main.Main.ptApplication.Login("trader", "trader1")
            WaitFor(Function() ProTrader.Main.Main.ptApplication.CurrentAccountList.Count > 0)
            _main = New PTFormMain
            ProTrader.Main.Main.mainForm = _main
            _main.Show()
            Application.DoEvents()
        End Sub

        Private Sub [Stop]()
            _main.Close()
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                form.Close()
            Next
            ProTrader.Main.Main.ptApplication.Logoff()
        End Sub

        Private Shared Function Find(Of T As Control)() As T
            Return Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) New Control() {f}.Concat(All(f))).OfType(Of T)().LastOrDefault()
        End Function

        Private Shared Function All(ByVal parent As Control) As IEnumerable(Of Control)
            Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) New Control() {c}.Concat(All(c)))
        End Function

        Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
            Dim until As Date = Date.UtcNow.AddSeconds(30)
            Do Until condition() OrElse Date.UtcNow > until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Return condition()
        End Function

        ''' <summary>
        ''' Opens Option quotes on EUR/USD, clicks the ask of the call whose strike is nearest the
        ''' spot and places the ticket that opens for account 1001: the tenor and strike clicked,
        ''' the ticket's call, tenor and strike, its status, and the Open positions row of the order.
        ''' </summary>
        Public Function BuyTheClickedCall() As String()
            Start()
            Try
                _main.QuotesToolStrip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Option quotes").PerformClick()
                Application.DoEvents()
                Dim quotes As PTFormOptionQuotes = Find(Of PTFormOptionQuotes)()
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

                _main.MainFormMenuStrip.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.OfType(Of ToolStripMenuItem)()).First(Function(i) i.Text = ProTrader.Main.Main.Strings.GetValue("title.open.positions")).PerformClick()
                Application.DoEvents()
                Dim positions As PTFormOpenPositions = Find(Of PTFormOpenPositions)()
                Dim cell As Func(Of PTGridRow, String, String) = Function(r, c) Convert.ToString(DirectCast(r(c), PTGridCell).Value, Globalization.CultureInfo.InvariantCulture)
                Dim row As Func(Of PTGridRow) = Function() positions.PTOpenPositionsGridView.DataQueryRows("").FirstOrDefault(Function(r) cell(r, "col.order.number") = orderNumber)
                WaitFor(Function() row() IsNot Nothing)
                Dim cells As String = String.Join(" ", {"col.product", "col.buy.or.sell", "col.type", "col.strike"}.Select(Function(c) cell(row(), c)))
                Return {String.Format(Globalization.CultureInfo.InvariantCulture, "True {0} {1}", quotes.selectedExpiry, strike), shown, ticket.LabelStatus.Text, cells}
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
