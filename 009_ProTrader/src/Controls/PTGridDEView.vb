Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports EvtaTro.Tools.Common.UI.DevEx.Repositories
Imports ProTrader.workspace

Namespace Controls

    ''' <summary>
    ''' The grid view of the screens. A screen declares its columns with CreateDataColumn, lays
    ''' them out with CreateLayout (each shown column under its own band, or under the band path
    ''' it names), then fills the rows with AddData or MergeData. The rows live in a DataTable
    ''' whose column properties (cellType, displayType, resourceFormatProperty, ...) tell the base
    ''' view how to show each cell.
    ''' </summary>
    Public Class PTGridDEView
        Inherits PTGridDEBandedGridViewBase

        ''' <summary>A footer summary of a column: its type, the field it runs over and its format.</summary>
        Public Class SummaryInfo
            Public SummaryType As DevExpress.Data.SummaryItemType
            Public FieldName As String
            ''' <summary>May hold tokenized text keys; they are translated when shown.</summary>
            Public Format As String

            Public Sub New(ByVal summaryType As DevExpress.Data.SummaryItemType, ByVal fieldName As String, ByVal format As String)
                Me.SummaryType = summaryType
                Me.FieldName = fieldName
                Me.Format = format
            End Sub
        End Class

        ''' <summary>
        ''' One change for MergeData. The rows whose cells equal every cell of match take the cells
        ''' of update. Without update the matched rows are deleted. When no row matches, a new row
        ''' is added if asked: from match and update (addIfMissing), or from insert and update.
        ''' </summary>
        Public Class bulkMatchUpdateData
            Public ReadOnly match As PTGridRow
            Public ReadOnly update As PTGridRow
            Public ReadOnly insert As PTGridRow

            ''' <summary>Deletes the rows that match.</summary>
            Public Sub New(ByVal match As PTGridRow)
                Me.match = match
            End Sub

            Public Sub New(ByVal match As PTGridRow, ByVal update As PTGridRow, ByVal addIfMissing As Boolean)
                Me.match = match
                Me.update = update
                If addIfMissing Then insert = match
            End Sub

            Public Sub New(ByVal match As PTGridRow, ByVal update As PTGridRow, ByVal insert As PTGridRow)
                Me.match = match
                Me.update = update
                Me.insert = insert
            End Sub
        End Class

        Public Class SymbolComboEventArgs
            Inherits EventArgs
            Public ReadOnly NewSymbol As String

            Public Sub New(ByVal newSymbol As String)
                Me.NewSymbol = newSymbol
            End Sub
        End Class

        Public Class mergedDataEventArgs
            Inherits EventArgs
        End Class

        ''' <summary>A product was picked in a product combo box cell.</summary>
        Public Event SymbolComboValueChanged(ByVal sender As Object, ByVal e As SymbolComboEventArgs)
        ''' <summary>MergeData has applied its changes.</summary>
        Public Event MergedData(ByVal sender As Object, ByVal e As mergedDataEventArgs)
        ''' <summary>A row was deleted through the grid's menu.</summary>
        Public Event RowDeleted(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>Set by the screens; the view does not read it.</summary>
        Public VScrollBarChanged As Boolean

        Private ReadOnly mTable As New DataTable
        Private ReadOnly mBandPaths As New Dictionary(Of String, String())

        Public Sub New()
            MyBase.New()
            AddHandler mTable.ColumnChanging, AddressOf Table_ColumnChanging
        End Sub

        ''' <summary>A view of the grid, with the workspace's grid style; asMainView makes it the grid's main view.</summary>
        Public Sub New(ByVal ownerGrid As PTGridDE, ByVal asMainView As Boolean)
            MyBase.New(ownerGrid)
            AddHandler mTable.ColumnChanging, AddressOf Table_ColumnChanging
            If asMainView Then ownerGrid.MainView = Me
        End Sub

        ''' <summary>Whether the view has a data column of that name.</summary>
        Default Public Overloads ReadOnly Property ColumnExtendedProperty(ByVal columnName As String) As Boolean
            Get
                Return mTable.Columns.Contains(columnName)
            End Get
        End Property

        ''' <summary>
        ''' Declares a column; CreateLayout shows it. bandPath names the bands above it (by
        ''' default one band named as the column); columnIndex places it among the shown columns
        ''' (-1: after those placed); customWidth fixes its width against best fits (-1 or 0: fitted);
        ''' bestFitPaddingWidth widens its band after a best fit. Whether cells take input is the
        ''' view's (OptionsBehavior.Editable); editable, set for the product combo box column, asks
        ''' nothing more of it.
        ''' </summary>
        Public Sub CreateDataColumn(ByVal name As String, ByVal type As Type, ByVal bandPath As String(), ByVal alignment As HorzAlignment,
                                    Optional ByVal cellType As ptGridColumnType = ptGridColumnType.Normal,
                                    Optional ByVal displayType As ptGridFormatType = ptGridFormatType.Normal,
                                    Optional ByVal editable As Boolean = False,
                                    Optional ByVal columnIndex As Integer = -1,
                                    Optional ByVal formatType As FormatType = FormatType.None,
                                    Optional ByVal formatString As String = Nothing,
                                    Optional ByVal customWidth As Integer = -1,
                                    Optional ByVal summary As SummaryInfo = Nothing,
                                    Optional ByVal resourceFormatProperty As String = Nothing,
                                    Optional ByVal emptyResourceProperty As String = Nothing,
                                    Optional ByVal bestFitPaddingWidth As Integer? = Nothing)
            Dim column As DataColumn = mTable.Columns.Add(name, type)
            With column.ExtendedProperties
                .Item("cellType") = cellType
                .Item("displayType") = displayType
                .Item("alignment") = alignment
                .Item("columnIndex") = columnIndex
                .Item("formatType") = formatType
                .Item("formatString") = formatString
                .Item("customWidth") = customWidth
                .Item("summaryInfo") = summary
                .Item("resourceFormatProperty") = resourceFormatProperty
                .Item("emptyResourceProperty") = emptyResourceProperty
                If bestFitPaddingWidth.HasValue Then .Item("bestFitPaddingWidth") = bestFitPaddingWidth.Value
            End With
            mBandPaths(name) = If(bandPath, New String() {name})
        End Sub

        ''' <summary>
        ''' Builds the grid's columns and bands from the declared columns and binds the rows. Shown
        ''' columns take their places in columnIndex order, then in the order declared; a band
        ''' comes where its first column does.
        ''' </summary>
        Public Sub CreateLayout(ByVal dock As DockStyle, Optional ByVal wordWrap As WordWrap = WordWrap.Default)
            BeginUpdate()
            Try
                Columns.Clear()
                Bands.Clear()
                BandCollection.Clear()
                OptionsView.ShowColumnHeaders = False
                Dim shown As New List(Of DataColumn)
                For Each dc As DataColumn In mTable.Columns
                    Dim gc As New BandedGridColumn With {.FieldName = dc.ColumnName, .Name = dc.ColumnName, .Caption = dc.ColumnName}
                    Dim alignment As HorzAlignment = CType(dc.ExtendedProperties("alignment"), HorzAlignment)
                    gc.AppearanceCell.TextOptions.HAlignment = alignment
                    gc.AppearanceCell.TextOptions.WordWrap = wordWrap
                    gc.AppearanceHeader.TextOptions.HAlignment = alignment
                    gc.DisplayFormat.FormatType = CType(dc.ExtendedProperties("formatType"), FormatType)
                    gc.DisplayFormat.FormatString = If(CStr(dc.ExtendedProperties("formatString")), "")
                    Dim cellType As ptGridColumnType = CType(dc.ExtendedProperties("cellType"), ptGridColumnType)
                    If cellType = ptGridColumnType.Checkbox Then gc.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
                    If cellType = ptGridColumnType.ProductCombobox Then gc.ColumnEdit = CreateProductComboBox()
                    If cellType <> ptGridColumnType.NotShownInGrid Then shown.Add(dc)
                    gc.Visible = False
                    Columns.Add(gc)
                    SetSummaryInfo(dc, gc)
                Next
                Dim ordered = shown.Select(Function(dc, i) New With {dc, .place = CInt(dc.ExtendedProperties("columnIndex")), i}).
                    OrderBy(Function(x) If(x.place >= 0, x.place, Integer.MaxValue)).ThenBy(Function(x) x.i)
                For Each item In ordered
                    Dim gc As BandedGridColumn = Columns(item.dc.ColumnName)
                    gc.OwnerBand = BandFor(item.dc.ColumnName)
                    gc.Visible = True
                    item.dc.ExtendedProperties("bandDepthKey") = String.Join("|", mBandPaths(item.dc.ColumnName))
                    Dim customWidth As Integer = CInt(item.dc.ExtendedProperties("customWidth"))
                    If customWidth > 0 Then gc.Width = customWidth
                Next
                If GridControl IsNot Nothing Then
                    Dim binding As BindingSource = TryCast(GridControl.DataSource, BindingSource)
                    If binding Is Nothing OrElse binding.DataSource IsNot mTable Then GridControl.DataSource = New BindingSource(mTable, Nothing)
                    GridControl.Dock = dock
                End If
            Finally
                EndUpdate()
            End Try
            UpdateLanguage()
        End Sub

        ''' <summary>The leaf band of a column's path, made with its parents when missing.</summary>
        Private Function BandFor(ByVal columnName As String) As GridBand
            Dim path As String() = mBandPaths(columnName)
            Dim band As GridBand = Nothing
            For depth As Integer = 0 To path.Length - 1
                Dim key As String = String.Join("|", path.Take(depth + 1))
                Dim found As GridBand = Nothing
                If Not BandCollection.TryGetValue(key, found) Then
                    found = New GridBand With {.Name = path(depth), .Caption = path(depth)}
                    If band Is Nothing Then Bands.Add(found) Else band.Children.Add(found)
                    BandCollection(key) = found
                End If
                band = found
            Next
            Return band
        End Function

        Private Shared Function IsUnder(ByVal band As GridBand, ByVal ancestor As GridBand) As Boolean
            Do While band IsNot Nothing
                If band Is ancestor Then Return True
                band = band.ParentBand
            Loop
            Return False
        End Function

        ''' <summary>A product picker over the long names of the company's symbols; its list scrolls in the window's scroll bar style.</summary>
        Private Function CreateProductComboBox() As PTDevxRepositoryItemComboBox
            Dim combo As New PTDevxRepositoryItemComboBox With {.ScrollBarStyle = Main.Main.workspace.styles.window}
            Dim symbols As FxBPricesInterfaces.ISymbolCollection = Models.Application.ApplicationModel.SymbolsCompany
            If symbols IsNot Nothing Then combo.Items.AddRange(Enumerable.Range(1, symbols.Count).Select(Function(i) symbols(i).SymbolLongName).ToArray())
            Return combo
        End Function

        Private Sub PTGridDEView_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles Me.CellValueChanged
            If mTable.Columns.Contains(e.Column.FieldName) AndAlso
                CType(mTable.Columns(e.Column.FieldName).ExtendedProperties("cellType"), ptGridColumnType) = ptGridColumnType.ProductCombobox Then
                RaiseEvent SymbolComboValueChanged(Me, New SymbolComboEventArgs(CStr(e.Value)))
            End If
        End Sub

        ''' <summary>Removes every column and row; the screen declares its columns again.</summary>
        Public Sub RemoveAllDataColumns()
            Columns.Clear()
            Bands.Clear()
            BandCollection.Clear()
            mBandPaths.Clear()
            SyncLock mTable.Rows.SyncRoot
                mTable.Rows.Clear()
                mTable.Columns.Clear()
            End SyncLock
        End Sub

        ''' <summary>Adds a row with the cells of data.</summary>
        Public Sub AddData(ByVal data As PTGridRow, ByVal forceBestFit As Boolean)
            SyncLock mTable.Rows.SyncRoot
                Dim row As DataRow = mTable.NewRow()
                SetCells(row, data)
                mTable.Rows.Add(row)
            End SyncLock
            If forceBestFit Then BestFitColumns()
        End Sub

        Public Sub MergeData(ByVal match As PTGridRow, ByVal update As PTGridRow, ByVal insert As PTGridRow, ByVal forceBestFit As Boolean)
            MergeData(New List(Of bulkMatchUpdateData) From {New bulkMatchUpdateData(match, update, insert)}, forceBestFit)
        End Sub

        ''' <summary>
        ''' Applies the changes in order on the grid's thread, then raises MergedData. Off that thread
        ''' they are handed to it and the call returns at once, so no caller's lock waits for it.
        ''' </summary>
        Public Sub MergeData(ByVal changes As List(Of bulkMatchUpdateData), ByVal forceBestFit As Boolean)
            If GridControl IsNot Nothing AndAlso GridControl.InvokeRequired Then
                GridControl.BeginInvoke(New Action(Of List(Of bulkMatchUpdateData), Boolean)(AddressOf MergeData), changes, forceBestFit)
                Return
            End If
            BeginDataUpdate()
            Try
                SyncLock mTable.Rows.SyncRoot
                    For Each change As bulkMatchUpdateData In changes
                        Dim matched As List(Of DataRow) = MatchingRows(change.match)
                        If change.update Is Nothing Then
                            For Each row As DataRow In matched
                                mTable.Rows.Remove(row)
                            Next
                        ElseIf matched.Count > 0 Then
                            For Each row As DataRow In matched
                                SetCells(row, change.update)
                            Next
                        ElseIf change.insert IsNot Nothing Then
                            Dim row As DataRow = mTable.NewRow()
                            SetCells(row, change.insert)
                            SetCells(row, change.update)
                            mTable.Rows.Add(row)
                        End If
                    Next
                End SyncLock
            Finally
                EndDataUpdate()
            End Try
            If forceBestFit Then BestFitColumns()
            RaiseEvent MergedData(Me, New mergedDataEventArgs)
        End Sub

        ''' <summary>Empties the cells of the matching rows, all but the cells of match; off the grid's thread it hands the work on, as MergeData does.</summary>
        Public Sub ClearColumnData(ByVal match As PTGridRow)
            If GridControl IsNot Nothing AndAlso GridControl.InvokeRequired Then
                GridControl.BeginInvoke(New Action(Of PTGridRow)(AddressOf ClearColumnData), match)
                Return
            End If
            SyncLock mTable.Rows.SyncRoot
                For Each row As DataRow In MatchingRows(match)
                    For Each column As DataColumn In mTable.Columns
                        If Not match.ContainsKey(column.ColumnName) Then row(column) = DBNull.Value
                    Next
                Next
            End SyncLock
        End Sub

        ''' <summary>The rows whose cells equal every cell of match, each value taken as the column's type.</summary>
        Private Function MatchingRows(ByVal match As PTGridRow) As List(Of DataRow)
            Dim keys = match.Select(Function(kv) New With {.column = mTable.Columns(kv.Key), .value = CellValue(mTable.Columns(kv.Key), kv.Value)}).ToList()
            Return mTable.Rows.Cast(Of DataRow)().Where(Function(r) keys.All(Function(k) k.column IsNot Nothing AndAlso Object.Equals(r(k.column), k.value))).ToList()
        End Function

        ''' <summary>The cell's value as the column's type; Nothing, and a price without data (001's Double.MinValue), leave the cell empty.</summary>
        Private Shared Function CellValue(ByVal column As DataColumn, ByVal cell As PTGridCell) As Object
            Dim value As Object = cell?.Value
            If value Is Nothing OrElse TypeOf value Is DBNull OrElse Object.Equals(value, Double.MinValue) Then Return DBNull.Value
            If column Is Nothing OrElse column.DataType Is GetType(Object) OrElse column.DataType.IsInstanceOfType(value) OrElse Not TypeOf value Is IConvertible Then Return value
            Return Convert.ChangeType(value, column.DataType, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Sub SetCells(ByVal row As DataRow, ByVal cells As PTGridRow)
            For Each kv As KeyValuePair(Of String, PTGridCell) In cells
                row(kv.Key) = CellValue(mTable.Columns(kv.Key), kv.Value)
            Next
        End Sub

        ''' <summary>Fits the columns to their texts; a column with a custom width keeps it.</summary>
        Public Overrides Sub BestFitColumns()
            MyBase.BestFitColumns()
            For Each dc As DataColumn In mTable.Columns
                Dim customWidth As Integer = CInt(dc.ExtendedProperties("customWidth"))
                If customWidth > 0 AndAlso Columns(dc.ColumnName) IsNot Nothing Then Columns(dc.ColumnName).Width = customWidth
            Next
        End Sub

        Public Sub SetSort(ByVal fieldName As String, ByVal order As DevExpress.Data.ColumnSortOrder)
            SetSort(New Dictionary(Of String, String) From {{fieldName, If(order = DevExpress.Data.ColumnSortOrder.Descending, "DESC", If(order = DevExpress.Data.ColumnSortOrder.Ascending, "ASC", ""))}})
        End Sub

        ''' <summary>Sorts by the columns in the order given, each "ASC" or "DESC".</summary>
        Public Sub SetSort(ByVal sorts As Dictionary(Of String, String))
            BeginSort()
            Try
                ClearSorting()
                For Each sort As KeyValuePair(Of String, String) In sorts
                    Dim order As DevExpress.Data.ColumnSortOrder = DevExpress.Data.ColumnSortOrder.None
                    If String.Equals(sort.Value, "ASC", StringComparison.OrdinalIgnoreCase) Then order = DevExpress.Data.ColumnSortOrder.Ascending
                    If String.Equals(sort.Value, "DESC", StringComparison.OrdinalIgnoreCase) Then order = DevExpress.Data.ColumnSortOrder.Descending
                    Columns(sort.Key).SortOrder = order
                Next
            Finally
                EndSort()
            End Try
        End Sub

        Public Sub ContextMenuCreateAddRowItem()
            ContextMenu.Items.Add(New ToolStripMenuItem(Main.Main.Strings.GetValue("menu.grid.add.row"), Nothing, Sub() AddNewRow()) With {.Tag = "menu.grid.add.row"})
        End Sub

        Public Sub ContextMenuCreateDeleteRowItem()
            ContextMenu.Items.Add(New ToolStripMenuItem(Main.Main.Strings.GetValue("menu.grid.delete.row"), Nothing, AddressOf DeleteRowItem_Click) With {.Tag = "menu.grid.delete.row"})
        End Sub

        ''' <summary>Deletes the row the menu was opened on.</summary>
        Private Sub DeleteRowItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim row As DataRow = GetDataRow(MenuShownForRowHandle)
            If row Is Nothing Then Return
            SyncLock mTable.Rows.SyncRoot
                mTable.Rows.Remove(row)
            End SyncLock
            RaiseEvent RowDeleted(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Keeps each shown column's name, place, width, visibility and sort.</summary>
        Public Sub Save(ByVal layout As PTXmlGrid)
            layout.columns.Clear()
            Dim shownColumns As List(Of BandedGridColumn) = VisibleColumns.Cast(Of BandedGridColumn)().ToList()
            For Each gc As BandedGridColumn In Columns
                If gc.OwnerBand Is Nothing Then Continue For
                Dim place As Integer = shownColumns.IndexOf(gc)
                layout.columns.Add(New PTXmlGridColumn With {
                    .name = gc.FieldName, .visible = place >= 0, .visibleIndex = place, .width = gc.Width,
                    .sortIndex = gc.SortIndex, .sortOrder = CInt(gc.SortOrder)})
            Next
        End Sub

        ''' <summary>
        ''' Restores a layout that Save kept: the bands take the order of their columns, the
        ''' columns their widths (kept against best fits), visibility and sort. Columns the layout
        ''' does not know keep their places after the others.
        ''' </summary>
        Public Sub Load(ByVal layout As PTXmlGrid)
            Dim saved As Dictionary(Of String, PTXmlGridColumn) = layout.columns.Where(Function(c) Columns(c.name) IsNot Nothing).ToDictionary(Function(c) c.name)
            BeginUpdate()
            Try
                For Each c As PTXmlGridColumn In saved.Values
                    Dim gc As BandedGridColumn = Columns(c.name)
                    gc.Width = c.width
                    mTable.Columns(c.name).ExtendedProperties("customWidth") = c.width
                    If gc.OwnerBand IsNot Nothing Then gc.OwnerBand.Visible = c.visible
                Next
                Dim place As Func(Of GridBand, Integer) =
                    Function(b) Columns.Cast(Of BandedGridColumn)().Where(Function(gc) IsUnder(gc.OwnerBand, b)).Select(Function(gc) If(saved.ContainsKey(gc.FieldName) AndAlso saved(gc.FieldName).visibleIndex >= 0, saved(gc.FieldName).visibleIndex, Integer.MaxValue)).DefaultIfEmpty(Integer.MaxValue).Min()
                Dim order As GridBand() = Bands.Cast(Of GridBand)().Select(Function(b, i) New With {b, i}).OrderBy(Function(x) place(x.b)).ThenBy(Function(x) x.i).Select(Function(x) x.b).ToArray()
                Bands.Clear()
                Bands.AddRange(order)
                BeginSort()
                ClearSorting()
                For Each c As PTXmlGridColumn In saved.Values.Where(Function(x) x.sortIndex >= 0).OrderBy(Function(x) x.sortIndex)
                    Columns(c.name).SortOrder = CType(c.sortOrder, DevExpress.Data.ColumnSortOrder)
                Next
                EndSort()
            Finally
                EndUpdate()
            End Try
        End Sub

    End Class

End Namespace
