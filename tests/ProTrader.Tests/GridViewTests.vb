Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports FxBPricesInterfaces
Imports FxBPrices
Imports ProTrader.Controls
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' The grid view of the screens: cells shown by their column's format type, rows merged by their
''' key cells, and the column layout kept in the workspace.
''' </summary>
Public Class GridViewTests

    Private ReadOnly mView As PTGridDEView

    Public Sub New()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pt-grid-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, "strings.en.txt"), {"col.product=Product", "col.price=Price", "lbl.order.buy=Buy", "lbl.no.bid=No bid", "fmt.lots={0} lots"})
        ProTrader.Main.Main.Strings = New ProTrader.Strings.PTStrings(folder, "en")
        ProTrader.Main.Main.config = New ProTrader.config.PTConfiguration()
        ProTrader.Main.Main.workspace = PTWorkspace.Load(Nothing, Nothing)
        Models.Application.ApplicationModel.SymbolsCompany = New CSymbolCollection({New CSymbol(New SymbolRecord With {.Symbol = "USDJPY", .SymbolLongName = "USD/JPY", .DecimalPlaces = 3})})
        mView = New PTGridDEView
        Dim grid As New PTGridDE With {.MainView = mView}
    End Sub

    Private Shared Function Row(ParamArray cells As Object()) As PTGridRow
        Dim result As New PTGridRow
        For i As Integer = 0 To cells.Length - 1 Step 2
            result.Item(CStr(cells(i))) = cells(i + 1)
        Next
        Return result
    End Function

    Private Function Text(ByVal rowHandle As Integer, ByVal column As String) As String
        Return mView.GetRowCellDisplayText(rowHandle, column)
    End Function

    <Fact>
    Public Sub RowsAddedShowTheTextOfTheirColumnsFormatType()
        mView.CreateDataColumn("col.product", GetType(String), Nothing, HorzAlignment.Near)
        mView.CreateDataColumn("strike_precision", GetType(Object), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid)
        mView.CreateDataColumn("col.price", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 0, , , , , "col.product", "lbl.no.bid")
        mView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, HorzAlignment.Far, , ptGridFormatType.StrikePriceString, , 1, , , , , "strike_precision")
        mView.CreateDataColumn("col.pl", GetType(Decimal), Nothing, HorzAlignment.Far, , ptGridFormatType.NonPriceValueString, , 2)
        mView.CreateDataColumn("col.net", GetType(Decimal), Nothing, HorzAlignment.Far, , ptGridFormatType.DecimalFormatFixed, , 3, , , , , "1")
        mView.CreateDataColumn("col.side", GetType(String), Nothing, HorzAlignment.Near, , ptGridFormatType.ResourceDisplayString, , 4)
        mView.CreateDataColumn("col.qty", GetType(Integer), Nothing, HorzAlignment.Far, , ptGridFormatType.ResourceFormatString, , 5, , , , , "fmt.lots")
        mView.CreateDataColumn("col.time", GetType(Date), Nothing, HorzAlignment.Far, , ptGridFormatType.DateFormatShortTimeOnly, , 6)
        mView.CreateLayout(DockStyle.Fill)

        mView.BeginDataUpdate()
        mView.AddData(Row("col.product", "USD/JPY", "strike_precision", 1, "col.price", 151.2, "col.strike", 150.26, "col.pl", 12345.5,
                          "col.net", 3, "col.side", "lbl.order.buy", "col.qty", 5, "col.time", New Date(2024, 3, 5, 14, 7, 9)), False)
        mView.AddData(Row("col.product", "USD/JPY", "col.pl", 200.0, "col.side", "unknown.key"), False)
        mView.EndDataUpdate()

        Assert.Equal(2, mView.RowCount)
        Assert.Equal("151.200", Text(0, "col.price"))
        Assert.Equal("150.3", Text(0, "col.strike"))
        Assert.Equal("12,345.50", Text(0, "col.pl"))
        Assert.Equal("3.0", Text(0, "col.net"))
        Assert.Equal("Buy", Text(0, "col.side"))
        Assert.Equal("5 lots", Text(0, "col.qty"))
        Assert.Equal("14:07", Text(0, "col.time"))
        Assert.Equal("No bid", Text(1, "col.price"))
        Assert.Equal("200", Text(1, "col.pl"))
        Assert.Equal("unknown.key", Text(1, "col.side"))
        ' Placed columns come first in their order, the others after them; captions are the texts of the names.
        Assert.Equal({"Price", "col.strike", "col.pl", "col.net", "col.side", "col.qty", "col.time", "Product"}, mView.Bands.Cast(Of DevExpress.XtraGrid.Views.BandedGrid.GridBand).Select(Function(b) b.Caption))
    End Sub

    <Fact>
    Public Sub MergeUpdatesMatchedRowsInPlaceAddsAndDeletesByTheirKeyCells()
        mView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, HorzAlignment.Far)
        mView.CreateDataColumn("col.bid", GetType(Decimal), Nothing, HorzAlignment.Far)
        mView.CreateLayout(DockStyle.Fill)
        mView.AddData(Row("col.strike", 1.1, "col.bid", 0.01), False)
        mView.AddData(Row("col.strike", 1.2, "col.bid", 0.02), False)
        mView.AddData(Row("col.strike", 1.3, "col.bid", 0.03), False)
        Dim kept As DataRow = mView.GetDataRow(1)
        Dim merges As Integer = 0
        AddHandler mView.MergedData, Sub() merges += 1

        mView.MergeData(New List(Of PTGridDEView.bulkMatchUpdateData) From {
            New PTGridDEView.bulkMatchUpdateData(Row("col.strike", 1.2), Row("col.bid", 0.025), True),
            New PTGridDEView.bulkMatchUpdateData(Row("col.strike", 1.4), Row("col.bid", 0.04), Row("col.strike", 1.4)),
            New PTGridDEView.bulkMatchUpdateData(Row("col.strike", 1.5), Row("col.bid", 0.05), False),
            New PTGridDEView.bulkMatchUpdateData(Row("col.strike", 1.1))}, False)

        Assert.Equal(1, merges)
        Dim rows = Enumerable.Range(0, mView.DataRowCount).Select(Function(i) Tuple.Create(CDbl(mView.GetRowCellValue(i, "col.strike")), CDbl(mView.GetRowCellValue(i, "col.bid")))).ToList()
        Assert.Equal({Tuple.Create(1.2, 0.025), Tuple.Create(1.3, 0.03), Tuple.Create(1.4, 0.04)}, rows)
        Assert.Same(kept, mView.GetDataRow(0))
    End Sub

    <Fact>
    Public Sub LayoutSavedAndLoadedKeepsColumnOrderWidthsAndSort()
        For Each name As String In {"col.product", "col.bid", "col.ask", "col.time"}
            mView.CreateDataColumn(name, GetType(String), Nothing, HorzAlignment.Near)
        Next
        mView.CreateLayout(DockStyle.Fill)
        ' The user moves the ask band first, widens the bid column, hides the time and sorts by bid.
        Dim bands = mView.Bands.Cast(Of DevExpress.XtraGrid.Views.BandedGrid.GridBand).ToList()
        mView.Bands.Clear()
        mView.Bands.AddRange({bands(2), bands(0), bands(1), bands(3)})
        mView.Columns("col.bid").Width = 140
        mView.Bands("col.time").Visible = False
        mView.SetSort("col.bid", DevExpress.Data.ColumnSortOrder.Descending)
        Dim layout As New PTXmlGrid
        mView.Save(layout)

        Dim other As New PTGridDEView
        Dim otherGrid As New PTGridDE With {.MainView = other}
        For Each name As String In {"col.product", "col.bid", "col.ask", "col.time"}
            other.CreateDataColumn(name, GetType(String), Nothing, HorzAlignment.Near)
        Next
        other.CreateLayout(DockStyle.Fill)
        other.AddData(Row("col.product", "EUR/USD", "col.bid", "a long bid text that a best fit would widen", "col.ask", "x"), False)
        other.Load(layout)
        other.BestFitColumns()

        Assert.Equal({"col.ask", "col.product", "col.bid"}, other.VisibleColumns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Select(Function(c) c.FieldName))
        Assert.Equal(140, other.Columns("col.bid").Width)
        Assert.Equal(DevExpress.Data.ColumnSortOrder.Descending, other.Columns("col.bid").SortOrder)
        Dim reloaded As New PTXmlGrid
        other.Save(reloaded)
        Assert.Equal(layout, reloaded)
    End Sub

End Class
