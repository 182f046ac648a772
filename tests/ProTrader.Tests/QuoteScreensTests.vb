Imports System.Windows.Forms
Imports FxBPricesInterfaces
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' The quote screens as the main window opens them, logged in to the stand-in trading server: the
''' cash quotes follow the prices, the option quotes show a tenor's calls and puts, and an alert
''' added from a quote grid shows in Alerts.
''' </summary>
Public Class QuoteScreensTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        Private Shared Function Row(view As ProTrader.Controls.PTGridDEView, product As String) As Integer
            Return Enumerable.Range(0, view.DataRowCount).Single(Function(i) view.GetRowCellDisplayText(i, "col.cross.rate") = product)
        End Function

        ''' <summary>
        ''' Opens Cash quotes: whether the EUR/USD row showed the current bid and offer, the bid
        ''' then, whether the bid moved, and whether the row then showed the new bid and offer.
        ''' </summary>
        Public Function CashQuotesFollowThePrice() As Object()
            Start()
            Try
                Dim quotes As PTFormCashQuotes = Open(Of PTFormCashQuotes)(_main.QuotesToolStrip, "Cash quotes")
                Dim view As ProTrader.Controls.PTGridDEView = quotes.PTQuoteGridView
                Dim price As Func(Of PriceValueTypes, Double) = Function(type) ProTrader.Main.Main.ptApplication.GetCurrentPrice("EUR/USD").Prices.PriceData(type)
                Dim shows As Func(Of Boolean) =
                    Function() CDbl(view.GetRowCellValue(Row(view, "EUR/USD"), "col.bid")) = price(PriceValueTypes.Bid) AndAlso CDbl(view.GetRowCellValue(Row(view, "EUR/USD"), "col.ask")) = price(PriceValueTypes.Ask)
                Dim first As Double = price(PriceValueTypes.Bid)
                Dim shownFirst As Boolean = WaitFor(shows)
                Dim moved As Boolean = WaitFor(Function() price(PriceValueTypes.Bid) <> first)
                Return {shownFirst, moved, WaitFor(shows)}
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Opens Option quotes, picks EUR/USD and its second expiry: the title, the tenor's call
        ''' strikes and bids, then (Puts clicked) its put strikes and bids.
        ''' </summary>
        Public Function OptionQuotesOfATenor() As Object()
            Start()
            Try
                Dim quotes As PTFormOptionQuotes = Open(Of PTFormOptionQuotes)(_main.QuotesToolStrip, "Option quotes")
                quotes.PTQuoteGridView.SetRowCellValue(0, quotes.PTQuoteGridView.Columns("col.cross.rate"), "EUR/USD")
                WaitFor(Function() quotes.TabControlExpiries.TabPages.Count > 1)
                quotes.TabControlExpiries.SelectedTabPageIndex = 1
                Dim view As ProTrader.Controls.PTGridDEView = quotes.PtGridOptionView
                Dim column As Func(Of String, Double()) = Function(name) Enumerable.Range(0, view.DataRowCount).Select(Function(i) CDbl(view.GetRowCellValue(i, name))).ToArray()
                WaitFor(Function() view.DataRowCount > 0)
                Dim calls As Object() = {column("col.strike"), column("col.bid")}
                quotes.RadioButtonPuts.PerformClick()
                Dim putBids As Double() = Nothing
                WaitFor(Function()
                            putBids = column("col.bid")
                            Return putBids.Length > 0 AndAlso putBids.First() < putBids.Last()
                        End Function)
                Return {quotes.Text, quotes.selectedExpiry, calls(0), calls(1), column("col.strike"), putBids}
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Opens Option quotes on EUR/USD's fourth expiry, then picks USD/JPY: the title, the
        ''' tabs, the one selected, USD/JPY's expiries and whether its strikes (near 150) showed.
        ''' </summary>
        Public Function OptionQuotesOfAnotherProduct() As Object()
            Start()
            Try
                Dim quotes As PTFormOptionQuotes = Open(Of PTFormOptionQuotes)(_main.QuotesToolStrip, "Option quotes")
                Dim view As ProTrader.Controls.PTGridDEView = quotes.PtGridOptionView
                quotes.PTQuoteGridView.SetRowCellValue(0, quotes.PTQuoteGridView.Columns("col.cross.rate"), "EUR/USD")
                WaitFor(Function() quotes.TabControlExpiries.TabPages.Count > 3)
                quotes.TabControlExpiries.SelectedTabPageIndex = 3
                WaitFor(Function() view.DataRowCount > 0)
                quotes.PTQuoteGridView.SetRowCellValue(0, quotes.PTQuoteGridView.Columns("col.cross.rate"), "USD/JPY")
                Dim shown As Boolean = WaitFor(Function() view.DataRowCount > 0 AndAlso CDbl(view.GetRowCellValue(0, "col.strike")) > 50 AndAlso quotes.Text.Contains("USD/JPY"))
                Return {quotes.Text, quotes.TabControlExpiries.TabPages.Count, quotes.TabControlExpiries.SelectedTabPageIndex,
                        ProTrader.Main.Main.ptApplication.ExpiryList("USD/JPY")(0).valueObject.selectedDisplay, shown}
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Opens the Option quotes sheet and picks EUR/USD, then GBP/USD, which has fewer expiries:
        ''' the expiry bands and whether strikes showed, for each.
        ''' </summary>
        Public Function OptionQuotesSheetOfFewerExpiries() As Object()
            Start()
            Try
                Dim sheet As PTFormOptionQuotesSheet = Open(Of PTFormOptionQuotesSheet)(_main.QuotesToolStrip, "Option quotes sheet")
                Dim view As ProTrader.Controls.PTGridDEView = sheet.PtGridOptionView
                Dim result As New List(Of Object)
                For Each product As String In {"EUR/USD", "GBP/USD"}
                    sheet.PTQuoteGridView.SetRowCellValue(0, sheet.PTQuoteGridView.Columns("col.cross.rate"), product)
                    result.Add(WaitFor(Function() view.DataRowCount > 0 AndAlso sheet.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate") = product))
                    result.Add(view.Bands.Cast(Of DevExpress.XtraGrid.Views.BandedGrid.GridBand)().Count(Function(b) IsNumeric(b.Name)))
                Next
                Return result.ToArray()
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Opens the Option quotes sheet on EUR/USD, focuses its first row and adds an alert from
        ''' the third row's menu over an ask: the third row's strike and the alert's.
        ''' </summary>
        Public Function AlertFromTheOptionQuotesSheet() As Double()
            Start()
            Try
                Dim sheet As PTFormOptionQuotesSheet = Open(Of PTFormOptionQuotesSheet)(_main.QuotesToolStrip, "Option quotes sheet")
                Dim view As ProTrader.Controls.PTGridDEView = sheet.PtGridOptionView
                sheet.PTQuoteGridView.SetRowCellValue(0, sheet.PTQuoteGridView.Columns("col.cross.rate"), "EUR/USD")
                WaitFor(Function() view.DataRowCount > 2)
                view.FocusedRowHandle = 0
                view.FocusedColumn = view.Columns.Cast(Of DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn)().First(Function(c) c.OwnerBand IsNot Nothing AndAlso c.OwnerBand.Name = "col.ask")
                view.ContextMenu.Show(sheet, Drawing.Point.Empty)
                view.MenuShownForRowHandle = 2
                view.ContextMenu.Items.Cast(Of ToolStripItem)().Single(Function(i) "menu.add.alert".Equals(i.Tag)).PerformClick()
                view.ContextMenu.Close()
                Dim dialog As PTFormAlert = Application.OpenForms.OfType(Of PTFormAlert)().Single()
                Dim result As Double() = {CDbl(view.GetRowCellValue(2, "col.strike")), dialog.Alert.strike}
                dialog.Close()
                Return result
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>Picks EUR/USD under the Quotes tool strip's Option map: the map's title and whether its strikes showed.</summary>
        Public Function OptionMapFromQuotes() As Object()
            Start()
            Try
                Dim button As ToolStripDropDownButton = _main.QuotesToolStrip.Items.OfType(Of ToolStripDropDownButton)().Single(Function(b) b.Text = "Option map")
                button.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "EUR/USD").PerformClick()
                Application.DoEvents()
                Dim map As PTFormOptionMap = Find(Of PTFormOptionMap)()
                Return {map.Text, WaitFor(Function() map.View.DataRowCount > 0)}
            Finally
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Opens EUR/USD's chart from the Charts tool strip, agrees to the disclaimer, then picks from
        ''' its menu Display > Line, Studies > Relative strength index twice, Drawings > Fibonacci arcs
        ''' and Clear drawings: the display type, the main pane's height before, with the study and
        ''' after, and the pixels of the arcs' colour before, with them and once cleared.
        ''' </summary>
        Public Function ChartMenu() As Object()
            Start()
            Dim agree As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler agree.Tick, Sub()
                                       For Each disclaimer As PTFormChartQuoteDisclaimer In Application.OpenForms.OfType(Of PTFormChartQuoteDisclaimer)().ToArray()
                                           disclaimer.chkAgree.Checked = True
                                           disclaimer.ButtonStandard.PerformClick()
                                       Next
                                   End Sub
            Try
                _main.ChartsToolStrip.Items.OfType(Of ToolStripDropDownButton)().Single().DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "EUR/USD").PerformClick()
                Dim chart As ProTrader.Controls.PTChartFX = Find(Of PTFormChartFX)().Chart
                WaitFor(Function() chart.Data.Points > 0)
                Dim pick As Action(Of String, String) = Sub(menu, item) chart.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(m) m.Text = menu).DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = item).PerformClick()
                Dim height As Func(Of Integer) = Function() chart.MainPane.BoundingRectangle.Height
                Dim arcs As Func(Of Integer) = Function()
                                                   Using shot As New Drawing.Bitmap(chart.Width, chart.Height)
                                                       chart.DrawToBitmap(shot, chart.ClientRectangle)
                                                       Return Enumerable.Range(0, shot.Width * shot.Height).Count(Function(i) shot.GetPixel(i Mod shot.Width, i \ shot.Width).ToArgb() = Drawing.Color.Green.ToArgb())
                                                   End Using
                                               End Function
                pick("Display", "Line")
                Dim result As New List(Of Object) From {chart.ChartFXFinancial.Gallery.Analytical.PriceDisplay.ToString(), height()}
                pick("Studies", "Relative strength index")
                result.Add(height())
                pick("Studies", "Relative strength index")
                result.AddRange({height(), arcs()})
                pick("Drawings", "Fibonacci arcs")
                result.Add(arcs())
                pick("Drawings", "Clear drawings")
                result.Add(arcs())
                Return result.ToArray()
            Finally
                agree.Dispose()
                [Stop]()
            End Try
        End Function

        ''' <summary>
        ''' Opens Cash quotes and Alerts, adds an alert from the EUR/USD row's menu (its bid cell) a
        ''' little below the bid and saves it as a sell alert: the Alerts row's product, side and price.
        ''' </summary>
        Public Function AlertFromAQuoteGrid() As String()
            Start()
            Try
                Dim quotes As PTFormCashQuotes = Open(Of PTFormCashQuotes)(_main.QuotesToolStrip, "Cash quotes")
                Dim alerts As PTFormAlerts = Open(Of PTFormAlerts)(_main.OrdersToolStrip, "Alerts")
                Dim view As ProTrader.Controls.PTGridDEView = quotes.PTQuoteGridView
                view.MenuShownForRowHandle = Row(view, "EUR/USD")
                view.FocusedColumn = view.Columns("col.bid")
                view.ContextMenu.Items.Cast(Of ToolStripItem)().Single(Function(i) "menu.add.alert".Equals(i.Tag)).PerformClick()
                Dim dialog As PTFormAlert = Application.OpenForms.OfType(Of PTFormAlert)().Single()
                Application.DoEvents()
                dialog.NumericUpDownLimit.Value = dialog.NumericUpDownLimit.Value - 0.001D
                dialog.ButtonSell.PerformClick()
                WaitFor(Function() alerts.PtGridView.DataRowCount > 0)
                Return {alerts.PtGridView.GetRowCellDisplayText(0, "col.product"), alerts.PtGridView.GetRowCellDisplayText(0, "col.buy.or.sell"),
                        alerts.PtGridView.GetRowCellDisplayText(0, "col.price"),
                        ProTrader.Main.Main.workspace.priceAlerts.items.Single().price.ToString(Globalization.CultureInfo.InvariantCulture)}
            Finally
                [Stop]()
            End Try
        End Function
    End Class

    <Fact>
    Public Sub TheCashQuotesShowASymbolsBidAndOfferAndFollowItsMoves()
        Dim result As Object() = _standIn.InClientDomain(Of Program)().CashQuotesFollowThePrice()
        Assert.Equal(New Object() {True, True, True}, result)
    End Sub

    <Fact>
    Public Sub TheOptionQuotesShowCallsAndPutsForATenor()
        Dim result As Object() = _standIn.InClientDomain(Of Program)().OptionQuotesOfATenor()
        Assert.StartsWith("Option quotes - EUR/USD", CStr(result(0)))
        Assert.EndsWith("(" & CStr(result(1)) & ")", CStr(result(0)))
        Dim callStrikes As Double() = CType(result(2), Double()), callBids As Double() = CType(result(3), Double())
        Dim putStrikes As Double() = CType(result(4), Double()), putBids As Double() = CType(result(5), Double())
        Assert.True(callStrikes.Length > 10 AndAlso putStrikes.Length > 10)
        Assert.Equal(callStrikes.OrderBy(Function(s) s), callStrikes)
        Assert.Equal(putStrikes.OrderBy(Function(s) s), putStrikes)
        ' Calls are worth less the higher their strike, puts more.
        Assert.True(callBids.Zip(callBids.Skip(1), Function(a, b) a >= b).All(Function(x) x) AndAlso callBids.First() > callBids.Last())
        Assert.True(putBids.Zip(putBids.Skip(1), Function(a, b) a <= b).All(Function(x) x) AndAlso putBids.First() < putBids.Last())
    End Sub

    <Fact>
    Public Sub AnotherProductShowsItsQuotesOnItsOwnExpiries()
        Dim result As Object() = _standIn.InClientDomain(Of Program)().OptionQuotesOfAnotherProduct()
        Assert.Equal("Option quotes - USD/JPY  " & CStr(result(3)), CStr(result(0)))
        Assert.Equal({2, 0}, {CInt(result(1)), CInt(result(2))})
        Assert.True(CBool(result(4)))
    End Sub

    <Fact>
    Public Sub TheOptionQuotesSheetGoesToAProductWithFewerExpiries()
        Assert.Equal(New Object() {True, 4, True, 2}, _standIn.InClientDomain(Of Program)().OptionQuotesSheetOfFewerExpiries())
    End Sub

    <Fact>
    Public Sub AnAlertFromTheOptionQuotesSheetTakesTheStrikeOfTheRowItsMenuWasOpenedOn()
        Dim result As Double() = _standIn.InClientDomain(Of Program)().AlertFromTheOptionQuotesSheet()
        Assert.Equal(result(0), result(1))
    End Sub

    <Fact>
    Public Sub QuotesOpensTheOptionMapOfAProduct()
        Assert.Equal(New Object() {"Option map - EUR/USD", True}, _standIn.InClientDomain(Of Program)().OptionMapFromQuotes())
    End Sub

    <Fact>
    Public Sub TheChartsMenuSetsTheDisplayAddsAndRemovesAStudyAndAddsAndClearsADrawing()
        Dim result As Object() = _standIn.InClientDomain(Of Program)().ChartMenu()
        Assert.Equal("Line", result(0))
        Assert.True(CInt(result(2)) < CInt(result(1)), "the study's pane")
        Assert.Equal(result(1), result(3))
        Assert.True(CInt(result(5)) > CInt(result(4)), "the arcs")
        Assert.Equal(result(4), result(6))
    End Sub

    <Fact>
    Public Sub AnAlertAddedFromAQuoteGridShowsInAlerts()
        Dim result As String() = _standIn.InClientDomain(Of Program)().AlertFromAQuoteGrid()
        Assert.Equal("EUR/USD", result(0))
        Assert.Equal("Sell", result(1))
        Assert.Equal(CDbl(result(3)), Double.Parse(result(2), Globalization.CultureInfo.CurrentCulture))
    End Sub

End Class
