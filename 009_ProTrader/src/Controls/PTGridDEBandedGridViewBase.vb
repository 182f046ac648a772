' Extends the banded grid view with the look, data access and interaction used by the trading
' grids. It paints rows, headers, footer, filter panel and row indicators from a workspace grid
' style, builds cell text from per-column extended properties of the bound DataTable, and raises
' its own hover, click, spin-edit and context-menu events. The bound DataTable, reached through a
' BindingSource or a DataView, holds both the column metadata and the rows that the query methods
' read; those reads and clears lock its Rows.SyncRoot, and most of them are marshalled onto the
' grid control's thread when called from elsewhere. Table_ColumnChanging records whether a numeric
' cell went up or down, per row handle and column, and RaiseCustomDrawCell later reads that record
' to colour the cell. The workspace's language and style events drive UpdateLanguage and
' UpdateStyle, which re-caption bands, columns and menus and reapply fonts and colours.
Option Explicit On
Option Infer Off
Imports BridgeTraderInterfaces
Imports EvtaTro.Tools.Common.UI.DevEx.Repositories
Imports PTStrings.GridColumnExtendedProperties
Imports DevExpress.XtraGrid.StyleFormatConditions
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.FilterEditor
Imports DevExpress.XtraEditors
Imports System.Threading
Imports ProTrader.Main
Imports FxBPricesInterfaces
Imports EvtaTro.ProTrader.Model.Interfaces
Imports EvtaTro.ProTrader.Common.ExtensionMethods
Imports EvtaTro.Tools.Common.UI.DevEx.Common
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports EvtaTro.Tools.Common.UI.DevEx.Contracts
Imports EvtaTro.Tools.Common.UI.DevEx.Extensions
Imports ProTrader.Models
Imports ProTrader.Models.Application
Imports EvtaTro.Tools.Common

Namespace Controls
Partial Public Class PTGridDEBandedGridViewBase : Inherits PTBandedGridViewBase
    ''' <summary>
    ''' Returned as ViewName for every view of this class, and of subclasses that do not override
    ''' ViewName.
    ''' </summary>
    Public Const UseViewName As String = "PTGridDEView"

    ''' <summary>
    ''' Times the colour-flag work in Table_ColumnChanging; its collected stats are logged once,
    ''' when the view is disposed.
    ''' </summary>
    Protected m_tableEventHandlerBM As IBenchmarker

    ''' <summary>
    ''' Takes its initial style from the workspace and listens for language and style changes, but
    ''' only when a workspace exists. Without one, m_style stays Nothing until Style is assigned,
    ''' and the painting overrides read Style without checking it, so Style has to be set before the
    ''' view paints.
    ''' </summary>
    Public Sub New(ByVal ownerGrid As DevExpress.XtraGrid.GridControl)
        MyBase.New(ownerGrid)

        If ProTrader.Main.Main.workspace IsNot Nothing Then
            ' Setting the field rather than the Style property skips UpdateStyle here. It also
            ' means a later Style assignment is not treated as the first one, so
            ' m_styleInitialized stays False for this view.
            m_style = Main.Main.workspace.styles.grid
            AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            AddHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
        End If

        m_tableEventHandlerBM = ApplicationModel.GetDebugBenchmarker()
    End Sub

    ''' <summary>
    ''' The stats are logged and the handlers removed only on explicit disposal; removing them stops
    ''' the workspace events from keeping a reference to this view.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            LogBenchmarkerStats("DataTable event handler", m_tableEventHandlerBM)
            If ProTrader.Main.Main.workspace IsNot Nothing Then
                RemoveHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
                RemoveHandler Main.Main.workspace.OnStyleChange, AddressOf UpdateStyle
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' The row font built from Style.fontRow, rebuilt by SetEvenOddRowStyle only when that font
    ''' setting changes, so styling each cell does not create a new Font.
    ''' </summary>
    Private m_rowFont As Font
    ''' <summary>
    ''' Shared by every grid view, so views with equal base fonts reuse one derived font; nothing in
    ''' StyledFont removes or disposes entries.
    ''' </summary>
    Private Shared ReadOnly s_styledFonts As New Dictionary(Of String, Font)

    ''' <summary>
    ''' A cell font in the given style, made once per base font and style and kept for every grid,
    ''' so that painting a cell makes no new font. Cells are painted on the UI thread only.
    ''' </summary>
    Public Shared Function StyledFont(ByVal baseFont As Font, ByVal fontStyle As FontStyle) As Font
        ' The key joins the base font's text form with the requested style, so the same font
        ' underlined and regular get two separate entries.
        Dim key As String = baseFont.ToString() & "|" & fontStyle.ToString()
        Dim result As Font = Nothing
        If Not s_styledFonts.TryGetValue(key, result) Then
            result = New Font(baseFont, fontStyle)
            s_styledFonts(key) = result
        End If
        Return result
    End Function

    ''' <summary>
    ''' ApplicationModel writes the stats through LogMsgWithGridName, so each line carries this
    ''' grid's name in brackets.
    ''' </summary>
    Protected Sub LogBenchmarkerStats(prefix As String, bm As IBenchmarker)
        ApplicationModel.ProcessBenchmarkerStats(prefix, bm, AddressOf LogMsgWithGridName, True)
    End Sub

#Region "RowCell hover code"

    ''' <summary>
    ''' These are unique keys into the component's Events list; each custom event below stores its
    ''' handlers under one key, and Assign copies handlers to another view using the same keys.
    ''' </summary>
    Private Shared ReadOnly hoverRowCellKey As Object = New Object
    Private Shared ReadOnly doubleClickRowCellKey As Object = New Object
    Private Shared ReadOnly linkCellClickedKey As Object = New Object
    Private Shared ReadOnly showRowCellMenuKey As Object = New Object
    Private Shared ReadOnly spinEditClickCellKey As Object = New Object

    'Event raised whenever the mouse hovers over a cell and then leaves
    '   consumers may want to display a tooltip
    Public Shadows Custom Event HoverRowCell As EventHandler(Of hoverRowCellArgs)
        AddHandler(ByVal value As EventHandler(Of hoverRowCellArgs))
            ' Handlers live in the Events list rather than in a delegate field, which is what lets
            ' Assign copy them from view to view by key.
            Events.AddHandler(hoverRowCellKey, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler(Of hoverRowCellArgs))
            Events.RemoveHandler(hoverRowCellKey, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As hoverRowCellArgs)
            ' Events gives back the combined delegate for every handler under the key, or Nothing
            ' when none is attached, in which case raising the event does nothing.
            Dim handler As EventHandler(Of hoverRowCellArgs) = TryCast(Events(hoverRowCellKey), EventHandler(Of hoverRowCellArgs))
            If handler IsNot Nothing Then handler.Invoke(sender, e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Unlike the constructor that takes a grid, this one reads no workspace style, subscribes to
    ''' nothing and leaves the benchmarker unset; Dispose then removes handlers that were never
    ''' added, which RemoveHandler tolerates.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Integer.MinValue stands for no row under the mouse. RaiseGetRowCellStyle compares this value
    ''' with row handles for the hover highlight, and RaiseCustomDrawCell compares it for the link
    ''' underline.
    ''' </summary>
    Private m_mouseOverRowHandle As Integer = Integer.MinValue
    Public Property MouseOverRowHandle() As Integer
        Get
            Return m_mouseOverRowHandle
        End Get
        Set(ByVal value As Integer)
            m_mouseOverRowHandle = value
        End Set
    End Property
    ''' <summary>
    ''' Paired with MouseOverRowHandle: a link cell is underlined only when both the row handle and
    ''' this field name match the cell being drawn.
    ''' </summary>
    Private m_mouseOverColumnFieldName As String = ""
    Public Property MouseOverColumnFieldName() As String
        Get
            Return m_mouseOverColumnFieldName
        End Get
        Set(ByVal value As String)
            m_mouseOverColumnFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' HoverRowCell handlers may fill tooltipText; OnHoverRowCell passes whatever they leave in it
    ''' to the grid control's tooltip after all of them have run.
    ''' </summary>
    Public Class hoverRowCellArgs : Inherits EventArgs
        Public rowHandle As Integer
        Public Column As DevExpress.XtraGrid.Columns.GridColumn
        Public tooltipText As String
        Public Sub New(ByVal rowHandle As Integer, ByVal Column As DevExpress.XtraGrid.Columns.GridColumn)
            Me.rowHandle = rowHandle
            Me.Column = Column
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' A new PTGridDEScrollInfo is created each time this property is read.
    ''' </summary>
    Protected Overrides ReadOnly Property CustomScrollInfo() As DevExpress.XtraGrid.Scrolling.ScrollInfo
        Get
            Return New PTGridDEScrollInfo(Me)
        End Get
    End Property

    ''' <summary>
    ''' Keeps horizontal scrolling in step between master and detail views. A master view pushes its
    ''' LeftCoord to the detail views of its visible rows; a detail view pushes its LeftCoord to its
    ''' parent.
    ''' </summary>
    Protected Overrides Sub DoLeftCoordChanged()
        MyBase.DoLeftCoordChanged()
        If Not IsDetailView Then
            UpdateDetailViewsLeftCoord()
        Else
            UpdateParentViewLeftCoord()
        End If
    End Sub

    Private Sub UpdateDetailViewsLeftCoord()
        ' Syncing happens only when columns keep fixed widths and details are set to follow the
        ' master's layout; `And` evaluates both conditions.
        If Not OptionsView.ColumnAutoWidth And OptionsView.AutoSynchronizeDetailsLayout Then
            Try
                BeginUpdate()
                ' Walks the visible rows starting from the top one. r is a visible index and
                ' rowHandle is its handle; the walk ends when the handle becomes Integer.MinValue,
                ' past the last visible row.
                Dim r = TopRowIndex
                Dim rowHandle = GetVisibleRowHandle(r)
                Do While rowHandle <> Integer.MinValue
                    ' A row can have several relations, and the detail view of each relation that
                    ' has one receives the master's LeftCoord.
                    For i As Integer = 0 To GetRelationCount(rowHandle) - 1
                        Dim view As PTGridDEBandedGridViewBase = CType(GetDetailView(rowHandle, i), PTGridDEBandedGridViewBase)
                        If view IsNot Nothing Then
                            view.LeftCoord = LeftCoord
                        End If
                    Next
                    ' The next row is found from the current visible index, and r is then
                    ' recomputed from the handle returned, on every pass.
                    rowHandle = GetNextVisibleRow(r)
                    r = GetVisibleIndex(rowHandle)
                Loop
            Finally
                ' EndUpdate sits in Finally so the update batch opened by BeginUpdate is closed
                ' even when a detail view throws.
                EndUpdate()
            End Try
        End If
    End Sub

    Private Sub UpdateParentViewLeftCoord()
        If Not OptionsView.ColumnAutoWidth And OptionsView.AutoSynchronizeDetailsLayout Then
            Try
                BeginUpdate()
                ' ParentView is Nothing for a top-level view, so the cast gives Nothing and no
                ' coordinate is pushed.
                Dim view As GridView = TryCast(ParentView, GridView)
                If view IsNot Nothing Then
                    view.LeftCoord = LeftCoord
                End If
            Finally
                EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' PTGridDE specific code
    ''' </summary>

    'gets/sets the PTGridDE specific columnextendedproperty
    Default Public Property ColumnExtendedProperty(ByVal columnName As String, ByVal propertyName As String) As Object
        Get
            ' Returns Nothing when no table is bound, the column is missing, or the column has no
            ' entry under propertyName.
            If DataSourceDataTable IsNot Nothing AndAlso DataSourceDataTable.Columns.Contains(columnName) AndAlso DataSourceDataTable.Columns.Item(columnName).ExtendedProperties.ContainsKey(propertyName) Then
                Return DataSourceDataTable.Columns.Item(columnName).ExtendedProperties.Item(propertyName)
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
            ' The ExtendedProperties Item setter adds the key when it is missing; writes made with
            ' no table bound, or to an unknown column, are dropped silently.
            If DataSourceDataTable IsNot Nothing AndAlso DataSourceDataTable.Columns.Contains(columnName) Then
                DataSourceDataTable.Columns.Item(columnName).ExtendedProperties.Item(propertyName) = Value
            End If

        End Set
    End Property

    'clear underlying datasource, optionally clear columns
    'devexpress code will do a re-configure/getfieldnames
    Public Sub DataClear(Optional ByVal clearColumns As Boolean = False)
        ' From another thread the clear is posted with BeginInvoke and the call returns before it
        ' runs, so the caller cannot rely on the table being empty when this returns.
        If GridControl IsNot Nothing AndAlso DataSourceDataTable IsNot Nothing Then
            If GridControl.InvokeRequired Then
                GridControl.BeginInvoke(New MethodInvoker(Sub()
                                                              DataClear(clearColumns)
                                                          End Sub))
            Else
                ' Clearing under Rows.SyncRoot keeps it from interleaving with DataQueryRows,
                ' DataQueryRowHandles and DataTableClone, which take the same lock.
                SyncLock DataSourceDataTable.Rows.SyncRoot
                    DataSourceDataTable.Rows.Clear()
                    DataSourceDataTable.Clear()
                    ' Dropping the columns also removes their extended properties, which the
                    ' formatting and painting code reads.
                    If clearColumns Then DataSourceDataTable.Columns.Clear()
                End SyncLock
            End If

        End If
    End Sub

    ''' <summary>
    ''' Clone copies the table's schema but none of its rows. Unlike the query methods this runs on
    ''' the calling thread and relies only on the lock; with no table bound it falls through and
    ''' returns Nothing.
    ''' </summary>
    Public Function DataTableClone() As DataTable
        If DataSourceDataTable IsNot Nothing Then
            SyncLock DataSourceDataTable.Rows.SyncRoot
                Return DataSourceDataTable.Clone
            End SyncLock
        End If
    End Function

    ''' <summary>
    ''' Direct table query access
    ''' </summary>
    Public Function DataQueryRows(ByVal selectQuery As String) As PTGridTable
        ' Off the grid's thread the query runs on it, after the changes MergeData handed there.
        If GridControl IsNot Nothing AndAlso GridControl.InvokeRequired Then Return CType(GridControl.Invoke(New Func(Of String, PTGridTable)(AddressOf DataQueryRows), selectQuery), PTGridTable)
        ' Each matching DataRow is copied column by column into a new PTGridRow keyed by column
        ' name, so the result holds values read under the lock rather than live rows. A filter
        ' that DataTable.Select cannot parse throws out of this method.
        Dim result As New PTGridTable()
        If DataSourceDataTable IsNot Nothing Then
            SyncLock DataSourceDataTable.Rows.SyncRoot
                For Each r As DataRow In DataSourceDataTable.Select(selectQuery)
                    Dim row As New PTGridRow
                    For Each c As DataColumn In r.Table.Columns
                        row.Item(c.ColumnName) = r.Item(c.ColumnName)
                    Next
                    result.Add(row)
                Next
            End SyncLock
        End If
        Return result
    End Function
    Public Function DataQueryRowHandles(ByVal selectQuery As String) As HashSet(Of Integer)
        ' Invoke blocks the caller until the grid's thread has built the set, so the result
        ' reflects the table as that thread sees it.
        If GridControl IsNot Nothing AndAlso GridControl.InvokeRequired Then Return CType(GridControl.Invoke(New Func(Of String, HashSet(Of Integer))(AddressOf DataQueryRowHandles), selectQuery), HashSet(Of Integer))
        Dim [handles] As New HashSet(Of Integer)
        If DataSourceDataTable IsNot Nothing Then
            SyncLock DataSourceDataTable.Rows.SyncRoot
                ' With a filter, each match's position in the table's Rows is the data-source
                ' index; without one, a running counter 0, 1, 2… is used instead of IndexOf.
                ' GetRowHandle turns that index into the view's row handle, which can differ from
                ' the index under sorting or grouping. Example: matches at Rows positions 3 and 7
                ' are looked up as GetRowHandle(3) and GetRowHandle(7).
                Dim rowIndex As Integer = -1
                Dim initialRowHandle As Integer
                Dim handlesArray As DataRow() = DataSourceDataTable.Select(selectQuery)
                For Each r As DataRow In handlesArray
                    'if we had a selectQuery filter, then row.Table.Rows.IndexOf() will be our initialRowHandle to
                    'start from. Otherwise, we'll just iterate down the rows.
                    If Not String.IsNullOrEmpty(selectQuery) Then 'form the filtered data
                        rowIndex = r.Table.Rows.IndexOf(r)
                    Else
                        rowIndex = rowIndex + 1
                    End If
                    ' An index the view cannot map gives Integer.MinValue and is left out of the
                    ' set, so the set can be smaller than the number of matches.
                    initialRowHandle = Me.GetRowHandle(rowIndex)

                    If initialRowHandle <> Integer.MinValue Then
                        [handles].Add(initialRowHandle)
                    End If
                Next
            End SyncLock
        End If
        Return [handles]
    End Function

    'rowhandle and column are from the base/pt gridview
    Public Custom Event ShowRowCellMenu As EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs)
        AddHandler(ByVal value As EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs))
            Events.AddHandler(showRowCellMenuKey, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs))
            Events.RemoveHandler(showRowCellMenuKey, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs)
            Dim handler As EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) = TryCast(Events(showRowCellMenuKey), EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs))
            If handler IsNot Nothing Then handler.Invoke(sender, e)
        End RaiseEvent
    End Event
    ''' <summary>
    ''' Carries only the DataRow; whoever calls OnDoubleClickRowCell supplies it.
    ''' </summary>
    Public Class rowCellClickArgs : Inherits EventArgs
        Public Row As System.Data.DataRow
    End Class
    Public Custom Event DoubleClickRowCell As EventHandler(Of rowCellClickArgs)
        AddHandler(ByVal value As EventHandler(Of rowCellClickArgs))
            Events.AddHandler(doubleClickRowCellKey, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler(Of rowCellClickArgs))
            Events.RemoveHandler(doubleClickRowCellKey, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As rowCellClickArgs)
            Dim handler As EventHandler(Of rowCellClickArgs) = TryCast(Events(doubleClickRowCellKey), EventHandler(Of rowCellClickArgs))
            If handler IsNot Nothing Then handler.Invoke(sender, e)
        End RaiseEvent
    End Event
    Public Custom Event LinkCellClicked As EventHandler(Of LinkCellEventArgs)
        AddHandler(ByVal value As EventHandler(Of LinkCellEventArgs))
            Events.AddHandler(linkCellClickedKey, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler(Of LinkCellEventArgs))
            Events.RemoveHandler(linkCellClickedKey, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As LinkCellEventArgs)
            Dim handler As EventHandler(Of LinkCellEventArgs) = TryCast(Events(linkCellClickedKey), EventHandler(Of LinkCellEventArgs))
            If handler IsNot Nothing Then handler.Invoke(sender, e)
        End RaiseEvent
    End Event
    ''' <summary>
    ''' MaxValue and MinValue travel with the row to SpinEditCellClicked handlers and are filled by
    ''' the caller of OnSpinEditCellClick.
    ''' </summary>
    Public Class spinEditCellClickArgs : Inherits EventArgs
        Public Row As DataRow
        Public MaxValue As Double
        Public MinValue As Double
    End Class
    Public Custom Event SpinEditCellClicked As EventHandler(Of spinEditCellClickArgs)
        AddHandler(ByVal value As EventHandler(Of spinEditCellClickArgs))
            Events.AddHandler(spinEditClickCellKey, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler(Of spinEditCellClickArgs))
            Events.RemoveHandler(spinEditClickCellKey, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As spinEditCellClickArgs)
            Dim handler As EventHandler(Of spinEditCellClickArgs) = TryCast(Events(spinEditClickCellKey), EventHandler(Of spinEditCellClickArgs))
            If handler IsNot Nothing Then handler.Invoke(sender, e)
        End RaiseEvent
    End Event

    'copy events
    Public Overloads Overrides Sub Assign(ByVal v As DevExpress.XtraGrid.Views.Base.BaseView, ByVal copyEvents As Boolean)

        ' The copy runs between BeginUpdate and EndUpdate so the view lays itself out once; a
        ' Nothing source is ignored entirely.
        If v IsNot Nothing Then
            BeginUpdate()
            Try
                MyBase.Assign(v, copyEvents)
                ' The five custom event keys are copied here explicitly. Each source delegate is
                ' added to this view's list, which keeps any handlers this view already had; a key
                ' with no handlers on the source adds nothing. Only a source of this class has
                ' these keys; any other view gets the base copy alone.
                If copyEvents Then
                    Dim bv As PTGridDEBandedGridViewBase = TryCast(v, PTGridDEBandedGridViewBase)
                    If bv IsNot Nothing Then
                        Events.AddHandler(PTGridDEBandedGridViewBase.doubleClickRowCellKey, bv.Events.Item(PTGridDEBandedGridViewBase.doubleClickRowCellKey))
                        Events.AddHandler(PTGridDEBandedGridViewBase.showRowCellMenuKey, bv.Events.Item(PTGridDEBandedGridViewBase.showRowCellMenuKey))
                        Events.AddHandler(PTGridDEBandedGridViewBase.linkCellClickedKey, bv.Events.Item(PTGridDEBandedGridViewBase.linkCellClickedKey))
                        Events.AddHandler(PTGridDEBandedGridViewBase.hoverRowCellKey, bv.Events.Item(PTGridDEBandedGridViewBase.hoverRowCellKey))
                        Events.AddHandler(PTGridDEBandedGridViewBase.spinEditClickCellKey, bv.Events.Item(PTGridDEBandedGridViewBase.spinEditClickCellKey))
                    End If

                End If
            Finally
                EndUpdate()
            End Try
        End If
    End Sub

    'bands
    Public Shadows ReadOnly Property BandCollection() As Dictionary(Of String, BandedGrid.GridBand)
        Get
            ' Shadows the base Bands with a dictionary keyed by string. BestFitColumns looks bands
            ' up here by a column's bandDepthKey, and setMinimumWidths sizes every visible band it
            ' holds.
            Return m_bands
        End Get
    End Property
    Private m_bands As New Dictionary(Of String, BandedGrid.GridBand)
    'header context menu items
    Protected ReadOnly Property HeaderMenuItems() As Dictionary(Of String, ToolStripMenuItem)
        Get
            Return m_headerMenuItems
        End Get
    End Property
    Private m_headerMenuItems As New Dictionary(Of String, ToolStripMenuItem)
    ''' <summary>
    ''' Shown by RaiseShowGridMenu on a band-header right-click, but only when it has items;
    ''' UpdateLanguage re-captions those items.
    ''' </summary>
    Private m_headerContextMenu As New PTContextMenuStrip
    Protected ReadOnly Property HeaderContextMenu() As ContextMenuStrip
        Get
            Return m_headerContextMenu
        End Get
    End Property
    ''' <summary>
    ''' The direction of a cell's latest value change; the numeric values follow the sign of a
    ''' comparison.
    ''' </summary>
    Protected Enum newValueComparisonStatus
        lower = -1
        nochange = 0
        higher = 1
    End Enum
    ''' <summary>
    ''' count is how many times the status was set for that cell since its row was last reset.
    ''' </summary>
    Protected Structure newValueComparisonStruct
        Public newValueStatus As newValueComparisonStatus
        Public count As Integer
    End Structure
    ''' <summary>
    ''' Keyed by row handle, then by column name; filled from Table_ColumnChanging and read while
    ''' cells are painted.
    ''' </summary>
    Private m_valueComparisonStatuses As New Dictionary(Of Integer, Dictionary(Of String, newValueComparisonStruct))
    Protected Property ValueComparisonStatus(ByVal RowHandle As Integer,
                                             ByVal ColumnName As String) As newValueComparisonStatus
        'this result is only a comparison of the 1st and 2nd values received..
        'any changes after this are ignored.
        '
        'in this way, when the row is initially displayed, it can be immediately
        'highlighted as higher or lower
        'once ResetValueComparisonStatus is called on the row-handle, no highlighting
        'will occur, until 2 updates have occured.
        Get
            ' Reports nochange until the cell has been set at least twice, then the latest
            ' direction stored. Example: a first change from 10 to 12 stores higher with count 1
            ' and reads as nochange; a second change from 12 to 11 stores lower with count 2 and
            ' reads as lower.
            Dim result As newValueComparisonStatus = newValueComparisonStatus.nochange
            If m_valueComparisonStatuses.ContainsKey(RowHandle) AndAlso m_valueComparisonStatuses(RowHandle).ContainsKey(ColumnName) Then
                Dim ret As newValueComparisonStruct = m_valueComparisonStatuses(RowHandle)(ColumnName)
                If ret.count > 1 Then
                    result = ret.newValueStatus
                End If
            End If
            Return result
        End Get
        Set(value As newValueComparisonStatus)
            ' A cell seen for the first time starts from a zeroed structure (nochange, count 0),
            ' so after this first set its count is 1.
            If Not m_valueComparisonStatuses.ContainsKey(RowHandle) Then
                m_valueComparisonStatuses(RowHandle) = New Dictionary(Of String, newValueComparisonStruct)
            End If
            Dim v As newValueComparisonStruct
            If m_valueComparisonStatuses(RowHandle).ContainsKey(ColumnName) Then
                v = m_valueComparisonStatuses(RowHandle)(ColumnName)
            End If
            v.newValueStatus = value
            v.count += 1
            m_valueComparisonStatuses(RowHandle)(ColumnName) = v
        End Set
    End Property

    ''' <summary>
    ''' Forgets every column of the row, so its cells paint in the plain row colour until each has
    ''' been set twice again.
    ''' </summary>
    Protected Sub ResetValueComparisonStatuses(ByVal RowHandle As Integer)
        m_valueComparisonStatuses.Remove(RowHandle)
    End Sub

    ''' <summary>
    ''' Also serves as the sink for benchmark stats; writes at Error level whatever the content,
    ''' with the grid's Name in brackets in front.
    ''' </summary>
    Protected Sub LogMsgWithGridName(ByVal strComment As String)
        ApplicationModel.Logger.WriteToLog(String.Format("{0} {1}", LogPrefix, strComment), LoggerConstants.LogLevel.Error)
    End Sub

    Private ReadOnly Property LogPrefix() As String
        Get
            Return String.Format("[{0}]", Name)
        End Get
    End Property

    ''' <summary>
    ''' Goes through the application's message box logger together with the exception, under the
    ''' same grid-name prefix.
    ''' </summary>
    Protected Sub LogErrorMsgWithGridName(ByVal strComment As String, ByVal aEx As Exception)
        ApplicationModel.AppMsgBox.LogErrorMsg(String.Format("{0} {1}", LogPrefix, strComment), aEx)
    End Sub

    ''' <summary>
    ''' Runs before the new value is stored, so e.Row still holds the old value and e.ProposedValue
    ''' the new one, which is what makes the comparison possible. Detached rows are skipped because
    ''' they are not part of the table and have no row handle.
    ''' </summary>
    Protected Overridable Sub Table_ColumnChanging(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        If e.Row.RowState <> DataRowState.Detached Then
            ' Only the two higher/lower column types record a direction; `Or` evaluates both
            ' comparisons.
            Dim colType As ptGridColumnType = CType(e.Column.ExtendedProperties("cellType"), ptGridColumnType)
            If colType = ptGridColumnType.HigherLowerColorStyle Or colType =
                ptGridColumnType.HigherLowerColorStyleAndLink Then

                Using ApplicationModel.CreateBenchmarkingSection(m_tableEventHandlerBM, "colchanging-updatecolorstyle")
                    'check if the value under this cell has increased/decreased, and set a flag
                    'for the CustomDrawCell event
                    Dim higherlower As newValueComparisonStatus = newValueComparisonStatus.nochange
                    ' Both values must read as numbers. Otherwise, for example a DBNull old value
                    ' whose text is empty, the change is stored as nochange, which still raises
                    ' the cell's count. Example: old value 1.2500 and proposed 1.2510 store
                    ' higher.
                    If IsNumeric(e.Row.Item(e.Column.ColumnName).ToString) And
                            IsNumeric(e.ProposedValue) Then

                        Dim currentvalue As Double = CDbl(e.Row.Item(e.Column.ColumnName).ToString)
                        Dim proposedvalue As Double = CDbl(e.ProposedValue)
                        If proposedvalue > currentvalue Then
                            higherlower = newValueComparisonStatus.higher
                        ElseIf proposedvalue < currentvalue Then
                            higherlower = newValueComparisonStatus.lower
                        End If
                    End If

                    ' sender is the table raising the event. The row's position in that table is
                    ' turned into the view's row handle, because the paint code finds the flag by
                    ' row handle.
                    Dim table As DataTable = TryCast(sender, DataTable)
                    ValueComparisonStatus(Me.GetRowHandle(table.Rows.IndexOf(e.Row)), e.Column.ColumnName) =
                        higherlower
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handlers run first, so the tooltip shown is whatever text they left in tooltipText, possibly
    ''' Nothing. The grid control must be a PTGridDE, or the cast throws.
    ''' </summary>
    Public Overloads Sub OnHoverRowCell(ByVal e As hoverRowCellArgs)
        RaiseEvent HoverRowCell(Me, e)
        If GridControl IsNot Nothing Then CType(GridControl, PTGridDE).SetToolTip(e.tooltipText)
    End Sub

    ''' <summary>
    ''' These On… methods are the public entry points that raise the view's custom events, with the
    ''' view as sender.
    ''' </summary>
    Public Overloads Sub OnLinkedCellClicked(ByVal e As LinkCellEventArgs)
        RaiseEvent LinkCellClicked(Me, e)
    End Sub

    Public Overloads Sub OnDoubleClickRowCell(ByVal e As rowCellClickArgs)
        RaiseEvent DoubleClickRowCell(Me, e)
    End Sub

    Public Overloads Sub OnSpinEditCellClick(ByVal e As spinEditCellClickArgs)
        RaiseEvent SpinEditCellClicked(Me, e)
    End Sub

    ''' <summary>
    ''' The row context menu, shown by RaiseShowGridMenu outside the header, filter and group
    ''' panels; items whose Tag holds resource keys get their text from UpdateLanguage.
    ''' </summary>
    Public ContextMenu As New PTContextMenuStrip
    Protected HeaderContextMenuColumNameOver As String
    ''' <summary>
    ''' Reset to Integer.MinValue on every menu request and set to the clicked row only for row-area
    ''' clicks, so menu handlers can tell which row the menu belongs to.
    ''' </summary>
    Public MenuShownForRowHandle As Integer = Integer.MinValue

    ''' <summary>
    ''' Replaces the grid's right-click menu. It first clears the main tab strip's own menu, then
    ''' either raises ShowRowCellMenu and shows ContextMenu, or, on a band header, remembers the
    ''' band and shows HeaderContextMenu; the column, filter and group panels get neither. The base
    ''' call still runs afterwards.
    ''' </summary>
    Protected Overrides Sub RaiseShowGridMenu(e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs)
        Main.Main.mainForm.MainTabStrip.ContextMenuStrip = Nothing
        MenuShownForRowHandle = Integer.MinValue
        Dim hit As DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridHitInfo = CType(e.HitInfo, BandedGrid.ViewInfo.BandedGridHitInfo)
        ' `And` evaluates every flag, and all four must be False for the row menu.
        If Not hit.InBandPanel And Not hit.InColumnPanel And Not hit.InFilterPanel And
    Not hit.InGroupPanel Then
            MenuShownForRowHandle = hit.RowHandle

            ' Handlers run before the menu is shown, so they can change its items for the clicked
            ' row.
            RaiseEvent ShowRowCellMenu(Me, e)
            'only enable delete if on a row
            For Each m As ToolStripItem In ContextMenu.Items
                ' The delete item is found by its Tag, the same resource key
                ' UpdateMenuItemsCaptions turns into its text. It is enabled only when the click
                ' hit a data row, so a right-click on empty space below the rows shows it
                ' disabled.
                If m.Tag IsNot Nothing AndAlso CStr(m.Tag) = "menu.grid.delete.row" Then
                    If e.HitInfo.InRow Then
                        m.Enabled = True
                    Else
                        m.Enabled = False
                    End If
                End If
            Next

            If GridControl IsNot Nothing Then
                CType(ContextMenu, ToolStripDropDown).Show(GridControl, e.Point)
            End If
        ElseIf hit.InBandPanel AndAlso hit.Band IsNot Nothing Then
            ' Holds the band's Name despite the field's name; header menu handlers read it to know
            ' which band was clicked.
            HeaderContextMenuColumNameOver = hit.Band.Name


            'show Context menu
            If GridControl IsNot Nothing AndAlso HeaderContextMenu.Items.Count > 0 Then
                CType(HeaderContextMenu, ToolStripDropDown).Show(GridControl, e.Point)
            End If
        End If
        MyBase.RaiseShowGridMenu(e)
    End Sub

    Public EnableOddEven As Boolean = True
    ''' <summary>
    ''' Order matters: the alternating row colours go on first, the hover colours overwrite them,
    ''' and the base call runs last on the result.
    ''' </summary>
    Protected Overrides Function RaiseGetRowCellStyle(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal state As DevExpress.XtraGrid.Views.Base.GridRowCellState, ByVal appearance As DevExpress.Utils.AppearanceObject) As DevExpress.Utils.AppearanceObject

        'set even/odd row backcolors
        SetEvenOddRowStyle(rowHandle, appearance)

        'hovered row background color
        If EnableHighlightTracking AndAlso rowHandle = MouseOverRowHandle Then

            ' A missing top or bottom hover colour leaves the even/odd value in place; the
            ' vertical gradient is set only together with a bottom colour.
            If Style.mouseOverHighlightColorTop IsNot Nothing Then
                appearance.BackColor = Style.mouseOverHighlightColorTop.ToColor
            End If
            If Style.mouseOverHighlightColorBottom IsNot Nothing Then
                appearance.BackColor2 = Style.mouseOverHighlightColorBottom.ToColor
                appearance.GradientMode = Drawing2D.LinearGradientMode.Vertical
            End If

        End If

        Return MyBase.RaiseGetRowCellStyle(rowHandle, column, state, appearance)
    End Function
    Public EnableHighlightTracking As Boolean = True
    ''' <summary>
    ''' Sets the row font when the style has one, then the alternating backgrounds. Parity comes
    ''' from the row handle, not from the row's position on screen.
    ''' </summary>
    Protected Sub SetEvenOddRowStyle(ByVal RowHandle As Integer, ByVal appearance As DevExpress.Utils.AppearanceObject)
        If Style.fontRow IsNot Nothing Then
            ' One row font is kept and made again only when the style's row font changes.
            If Not Style.fontRow.IsEqual(m_rowFont) Then m_rowFont = Style.fontRow.ToFont
            appearance.Font = m_rowFont
        End If

        'even/odd row background colors
        If EnableOddEven Then
            ' Example: handle 4 paints as even; a group row handle such as -1 paints as odd,
            ' because -1 Mod 2 is -1.
            If RowHandle Mod 2 = 0 Then
                'even
                If Style.backColorEvenRowTop IsNot Nothing Then
                    appearance.BackColor = Style.backColorEvenRowTop.ToColor
                End If
                If Style.backColorEvenRowBottom IsNot Nothing Then
                    appearance.BackColor2 = Style.backColorEvenRowBottom.ToColor
                    appearance.GradientMode = Drawing2D.LinearGradientMode.Vertical
                End If
            Else
                'odd
                If Style.backColorOddRowTop IsNot Nothing Then
                    appearance.BackColor = Style.backColorOddRowTop.ToColor
                End If
                If Style.backColorOddRowBottom IsNot Nothing Then
                    appearance.BackColor2 = Style.backColorOddRowBottom.ToColor
                    appearance.GradientMode = Drawing2D.LinearGradientMode.Vertical
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only while the footer is shown, its background is painted here in the summary colours and
    ''' marked handled, so the default background is not drawn.
    ''' </summary>
    Protected Overrides Sub RaiseCustomDrawFooter(e As RowObjectCustomDrawEventArgs)
        If OptionsView.ShowFooter Then
            With e.Appearance
                .BackColor = Style.backColorSummaryTop.ToColor
                .BackColor2 = Style.backColorSummaryBottom.ToColor
                .GradientMode = Drawing2D.LinearGradientMode.Vertical
                .DrawBackground(e.Cache, e.Bounds)
            End With
            e.Handled = True
        End If
        MyBase.RaiseCustomDrawFooter(e)
    End Sub

    ''' <summary>
    ''' Only font and colour are set and Handled is left alone, so the cell itself is still drawn by
    ''' the base painting.
    ''' </summary>
    Protected Overrides Sub RaiseCustomDrawFooterCell(e As FooterCellCustomDrawEventArgs)
        With e.Appearance
            .Font = Style.fontSummary.ToFont
            .ForeColor = Style.fontSummary.foreColor.ToColor
        End With
        MyBase.RaiseCustomDrawFooterCell(e)
    End Sub

    ''' <summary>
    ''' Draws the background and text in the summary colours itself, then the panel's buttons
    ''' through a separate filter panel painter, which copies the current state of each button from
    ''' ViewInfo.
    ''' </summary>
    Protected Overrides Sub RaiseCustomDrawFilterPanel(e As CustomDrawObjectEventArgs)
        With e.Appearance
            .Font = Style.fontSummary.ToFont
            .ForeColor = Style.fontSummary.foreColor.ToColor
            .BackColor = Style.backColorSummaryTop.ToColor
            .BackColor2 = Style.backColorSummaryBottom.ToColor
            .GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
            .DrawBackground(e.Cache, e.Bounds)
            .DrawString(e.Cache, Me.FilterPanelText, New Rectangle(e.Bounds.X + 40, e.Bounds.Y, e.Bounds.Width - 40, e.Bounds.Height))
            Dim args As New DevExpress.XtraGrid.Drawing.GridFilterPanelInfoArgs
            With args
                ' The border is made transparent so the painter draws no visible frame over the
                ' background drawn above.
                .Appearance.BorderColor = Color.Transparent
                .Bounds = e.Bounds
                .ActiveButtonInfo.Assign(ViewInfo.FilterPanel.ActiveButtonInfo)
                .CloseButtonInfo.Assign(ViewInfo.FilterPanel.CloseButtonInfo)
                .CustomizeButtonInfo.Assign(ViewInfo.FilterPanel.CustomizeButtonInfo)
                .MRUButtonInfo.Assign(ViewInfo.FilterPanel.MRUButtonInfo)
                .Cache = e.Cache
                .Graphics = e.Cache.Graphics
                ' This painter uses the default look and feel with borderless buttons, not this
                ' view's own look and feel.
                Dim painter As New DevExpress.XtraGrid.Drawing.GridFilterPanelPainter(DevExpress.XtraEditors.Controls.EditorButtonHelper.GetPainter(DevExpress.XtraEditors.Controls.BorderStyles.NoBorder, DevExpress.LookAndFeel.UserLookAndFeel.Default), DevExpress.Utils.Drawing.CheckPainterHelper.GetPainter(DevExpress.LookAndFeel.UserLookAndFeel.Default))
                painter.DrawObject(args)
            End With
            e.Handled = True
        End With

        MyBase.RaiseCustomDrawFilterPanel(e)
    End Sub

    ''' <summary>
    ''' While ShowingPopup is True the header is left to the default painter; otherwise it is
    ''' painted here entirely and marked handled.
    ''' </summary>
    Protected Overrides Sub RaiseCustomDrawBandHeader(ByVal e As EventArgs)
        Dim args As BandedGrid.BandHeaderCustomDrawEventArgs = TryCast(e, BandedGrid.BandHeaderCustomDrawEventArgs)
        If Not ShowingPopup Then
            'is any column of this band filtered
            Dim isFiltered As Boolean = False
            ' A band counts as filtered when any of its columns has a non-empty filter string; the
            ' first such column stops the scan.
            For Each col As GridColumn In args.Band.Columns
                If col.FilterInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(col.FilterInfo.FilterString) Then
                    isFiltered = True
                    Exit For
                End If
            Next

            ' The border colour comes from the workspace window style rather than the grid style,
            ' the same colour UpdateStyle gives the header panel border.
            With args.Info.Appearance
                .BorderColor = Main.Main.workspace.styles.window.controlBorderColor.ToColor
                .Options.UseBorderColor = True
            End With
            With args.Info.BackAppearance
                If isFiltered Then
                    .Font = Style.fontHeaderFiltered.ToFont
                    .ForeColor = Style.fontHeaderFiltered.foreColor.ToColor
                    .BackColor = Style.backColorHeaderFilteredTop.ToColor
                    .BackColor2 = Style.backColorHeaderFilteredBottom.ToColor
                Else
                    .Font = Style.fontHeader.ToFont
                    .ForeColor = Style.fontHeader.foreColor.ToColor
                    .BackColor = Style.backColorHeaderTop.ToColor
                    .BackColor2 = Style.backColorHeaderBottom.ToColor
                End If
                .GradientMode = Drawing2D.LinearGradientMode.Vertical
                .Options.UseFont = True
                .Options.UseBackColor = True
                ' Drawn in this order: background, caption, border, then the header's inner
                ' elements, so each later part sits on top of the earlier ones.
                .DrawBackground(args.Cache, args.Bounds)
                .DrawString(args.Cache, args.Band.Caption, args.Bounds)
            End With
            DevExpress.Utils.Drawing.BorderHelper.GetPainter(DevExpress.XtraEditors.Controls.BorderStyles.Simple).DrawObject(New DevExpress.Utils.Drawing.BorderObjectInfoArgs(args.Cache, args.Info.Appearance, args.Bounds))

            For Each element As DevExpress.Utils.Drawing.DrawElementInfo In args.Info.InnerElements
                DevExpress.Utils.Drawing.ObjectPainter.DrawObject(args.Cache, element.ElementPainter, element.ElementInfo)
            Next

            'filter indicator
            If isFiltered Then
                ' The filter mark is the skin's smart filter button, drawn as a 10×10 square in
                ' the header's top-right corner.
                Dim skinElement As DevExpress.Skins.SkinElement = DevExpress.Skins.GridSkins.GetSkin(Me.LookAndFeel).Item(DevExpress.Skins.GridSkins.SkinSmartFilterButton)
                Dim painter As DevExpress.Skins.SkinElementPainter = DevExpress.Skins.SkinElementPainter.Default
                Dim info As New DevExpress.Skins.SkinElementInfo(skinElement, args.Bounds)
                info.Cache = args.Cache
                info.ImageIndex = -1
                ' Example: for a header whose bounds end at x = 200, the mark spans x = 190 to
                ' 200, one pixel below the header's top.
                info.Bounds = New Rectangle(args.Bounds.Right - 10, args.Info.Bounds.Y + 1, 10, 10)
                info.Graphics = args.Cache.Graphics
                painter.DrawObject(info)
            End If
            args.Handled = True
        End If
        MyBase.RaiseCustomDrawBandHeader(e)
    End Sub

    Private Sub PTGridDEBandedGridViewBase_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs) Handles Me.CustomDrawCell
    End Sub

    ''' <summary>
    ''' Cells in the first visible column deal only with the detail expand button; every other
    ''' column is coloured and underlined according to its cellType. So in this method the first
    ''' column never gets the higher/lower colour or the link underline.
    ''' </summary>
    Protected Overrides Sub RaiseCustomDrawCell(ByVal e As RowCellCustomDrawEventArgs)
        If e.Column.VisibleIndex = 0 And OptionsDetail.SmartDetailExpandButtonMode <> DetailExpandButtonMode.AlwaysEnabled Then
            'hide the expand button for rows without details
            Dim isEmpty As Boolean
            ' CheckAllDetails hides the button only when every relation of the row is empty; the
            ' other non-AlwaysEnabled modes ask IsMasterRowEmpty.
            If OptionsDetail.SmartDetailExpandButtonMode = DetailExpandButtonMode.CheckAllDetails Then
                isEmpty = True
                For i As Integer = 0 To GetRelationCount(e.RowHandle) - 1
                    If Not IsMasterRowEmptyEx(e.RowHandle, i) Then
                        isEmpty = False
                        Exit For
                    End If
                Next
            Else
                isEmpty = IsMasterRowEmpty(e.RowHandle)
            End If
            If isEmpty Then
                ' An empty button rectangle keeps the expand button from being drawn for this
                ' cell.
                TryCast(e.Cell, DevExpress.XtraGrid.Views.Grid.ViewInfo.GridCellInfo).CellButtonRect = Rectangle.Empty
            End If
        ElseIf DataSourceDataTable IsNot Nothing Then
            Dim colType As ptGridColumnType = CType(DataSourceDataTable.Columns(e.Column.FieldName).ExtendedProperties("cellType"), ptGridColumnType)
            If colType = ptGridColumnType.HigherLowerColorStyle Or colType = ptGridColumnType.HigherLowerColorStyleAndLink Then
                ' A cell with no recorded direction, or set only once since its reset, goes back
                ' to the row's own fore colour.
                Dim status As newValueComparisonStatus = ValueComparisonStatus(e.RowHandle, e.Column.FieldName)
                If status = newValueComparisonStatus.higher Then
                    e.Appearance.ForeColor = Main.Main.workspace.styles.priceChange.foreColorPriceIncreased.ToColor
                ElseIf status = newValueComparisonStatus.lower Then
                    e.Appearance.ForeColor = Main.Main.workspace.styles.priceChange.foreColorPriceDecreased.ToColor
                Else
                    e.Appearance.ForeColor = Style.fontRow.foreColor.ToColor
                End If
            End If
            If colType = ptGridColumnType.HigherLowerColorStyleAndLink Or colType = ptGridColumnType.Link Then
                'underline the link under the mouse
                Dim cellFontStyle As FontStyle = FontStyle.Regular
                ' `And` evaluates both comparisons; only the exact hovered cell is underlined, and
                ' other link cells are drawn Regular even if their font had another style.
                If MouseOverRowHandle = e.RowHandle And MouseOverColumnFieldName = e.Column.FieldName Then
                    cellFontStyle = FontStyle.Underline
                End If
                ' The link font is cached per appearance font and style, so it always derives from
                ' the current appearance font.
                e.Appearance.Font = StyledFont(e.Appearance.Font, cellFontStyle)
            End If
        End If
        MyBase.RaiseCustomDrawCell(e)
    End Sub

    ''' <summary>
    ''' Every displayed value passes through GetCustomDisplayText; on an error it is logged and the
    ''' base call still runs. Because the format string is a property passed ByRef, VB copies any
    ''' value assigned to it back into the column's DisplayFormat.FormatString, which
    ''' ResourceFormatString columns make use of.
    ''' </summary>
    Protected Overrides Sub RaiseCustomColumnDisplayText(ByVal e As CustomColumnDisplayTextEventArgs)
        Try
            e.DisplayText = GetCustomDisplayText(e.Value, e.RowHandle, e.Column.FieldName, e.Column.DisplayFormat.FormatString)
        Catch ex As Exception
            LogErrorMsgWithGridName("Error in RaiseCustomColumnDisplayTest", ex)
        End Try
        MyBase.RaiseCustomColumnDisplayText(e)
    End Sub

    ''' <summary>
    ''' Formats with an empty display format, so Normal columns fall back to the value's ToString;
    ''' any error is logged and gives an empty string.
    ''' </summary>
    Public Function GetCustomDisplayText(ByVal cellValue As Object, ByVal rowHandle As Integer, ByVal columnName As String) As String
        Try
            Return GetCustomDisplayText(cellValue, rowHandle, columnName, "")
        Catch ex As Exception
            LogErrorMsgWithGridName("Error in GetCustomDisplayText (non-event handler)", ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Picks a format string from the column's displayType extended property, then applies it
    ''' according to the value's type; branches that set result directly skip that final step.
    ''' Nothing is returned when no branch produces text. Example: an Integer 5 in a
    ''' ProductPriceString column is not counted as a number, so it gets no format and the result is
    ''' Nothing.
    ''' </summary>
    Private Function GetCustomDisplayText(ByVal cellValue As Object, ByVal rowHandle As Integer, ByVal columnName As String, ByRef displayFormatString As String) As String
        Dim result As String = Nothing
        Dim col As DataColumn = DataSourceDataTable.Columns(columnName)
        Dim formatString As String = Nothing
        ' Nothing and DBNull show the text of the column's emptyResourceProperty resource, or an
        ' empty string when the column names none.
        If cellValue Is Nothing OrElse Object.Equals(DBNull.Value, cellValue) Then
            Dim emptyResource As String = CStr(col.ExtendedProperties("emptyResourceProperty"))
            If Not String.IsNullOrEmpty(emptyResource) Then
                result = Main.Main.Strings.GetValue(emptyResource, False)
            Else
                result = ""
            End If
        ElseIf DataSourceDataTable IsNot Nothing Then
            Dim formatType As ptGridFormatType = CType(col.ExtendedProperties("displayType"), ptGridFormatType)
            Dim resourceProperty As String = CStr(col.ExtendedProperties("resourceFormatProperty"))
            ' Only Double and Decimal count as numbers; for example an Integer with a format
            ' string falls through to String.Format in the last step.
            Dim isNumber As Boolean = TypeOf cellValue Is Double OrElse TypeOf cellValue Is Decimal
            Dim isDate As Boolean = TypeOf cellValue Is DateTime
            ' The row is used by the types that read a sibling column named in
            ' resourceFormatProperty.
            Dim row As DataRow = Me.GetDataRow(rowHandle)
            Select Case formatType
                Case ptGridFormatType.Normal
                    formatString = displayFormatString
                    If String.IsNullOrEmpty(formatString) Then
                        result = cellValue.ToString
                    End If
                ' resourceFormatProperty names another column holding the product, whose value
                ' selects the price format; with no such column, or an empty product, no format is
                ' set.
                Case ptGridFormatType.ProductPriceString
                    If isNumber Then
                        Dim product As String = ""
                        If Not String.IsNullOrEmpty(resourceProperty) AndAlso DataSourceDataTable.Columns.Contains(resourceProperty) Then
                            product = CStr(row(resourceProperty))
                        End If
                        If Not String.IsNullOrEmpty(product) Then
                            formatString = Utilities.Format.PriceFormatString(product)
                        End If
                    End If
                ' The sibling column can hold a position, an option quote, a quote range or an
                ' Integer, and each selects the strike format differently; a range with no quotes,
                ' or any other type, leaves no format.
                Case ptGridFormatType.StrikePriceString
                    If isNumber Then
                        Dim source As Object = Nothing
                        If Not String.IsNullOrEmpty(resourceProperty) AndAlso DataSourceDataTable.Columns.Contains(resourceProperty) Then
                            source = row(resourceProperty)
                        End If
                        If TypeOf source Is IBTPosition Then
                            Dim position As IBTPosition = CType(source, IBTPosition)
                            formatString = ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(position.Product, position.ExpirationDate)
                        ElseIf TypeOf source Is IOptionQuote Then
                            Dim quote As IOptionQuote = CType(source, IOptionQuote)
                            formatString = ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(quote.Symbol, quote.ExpirationDate)
                        ElseIf TypeOf source Is IOptionQuoteRange Then
                            Dim quoteRange As IOptionQuoteRange = CType(source, IOptionQuoteRange)
                            If quoteRange.Count > 0 Then
                                formatString = ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(quoteRange(0).Symbol, quoteRange)
                            End If
                        ElseIf TypeOf source Is Integer Then
                            formatString = ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(CInt(source))
                        End If
                    End If
                Case ptGridFormatType.NonPriceValueString
                    If isNumber Then
                        formatString = Utilities.Format.NonPriceValueFormatString(CDbl(cellValue))
                    End If
                Case ptGridFormatType.NonPriceValueStringWithCurrency
                    If isNumber Then
                        formatString = Utilities.Format.NonPriceValueFormatString(CDbl(cellValue))
                        ' The currency from the col.currency column is appended to the format
                        ' itself after a space, so it appears after the number; a missing column,
                        ' DBNull or empty text adds nothing.
                        If DataSourceDataTable.Columns.Contains("col.currency") AndAlso Not IsDBNull(row("col.currency")) AndAlso Not String.IsNullOrEmpty(CStr(row("col.currency"))) Then
                            formatString &= " " & row("col.currency")
                        End If
                    End If
                ' Here resourceFormatProperty holds the decimal count as text, e.g. "4" gives
                ' DecimalFormatString(4); text that is not an integer leaves no format.
                Case ptGridFormatType.DecimalFormatFixed
                    Dim decimals As Integer
                    If isNumber AndAlso Integer.TryParse(resourceProperty, decimals) Then
                        formatString = Utilities.Format.DecimalFormatString(decimals)
                    End If
                Case ptGridFormatType.DecimalFormatByIBTPosition
                    If isNumber Then
                        Dim position As IBTPosition = Nothing
                        If Not String.IsNullOrEmpty(resourceProperty) AndAlso DataSourceDataTable.Columns.Contains(resourceProperty) Then
                            position = TryCast(row(resourceProperty), IBTPosition)
                        End If
                        If position IsNot Nothing Then
                            Dim decimals As Integer
                            ' A zero value uses 0 decimals whatever the position's
                            ' CashRoundingLength is.
                            If CDbl(cellValue) = 0 Then
                                decimals = 0
                            Else
                                decimals = position.CashRoundingLength
                            End If
                            formatString = Utilities.Format.DecimalFormatString(decimals)
                        End If
                    End If
                ' resourceFormatProperty is a composite format applied directly to the value, e.g.
                ' "{0} lots" with 5 gives "5 lots"; a pattern String.Format rejects throws to the
                ' caller.
                Case ptGridFormatType.FixedFormatString
                    result = String.Format(resourceProperty, cellValue)
                ' Values that are not DateTime get no format here; "t" is the standard short-time
                ' pattern.
                Case ptGridFormatType.DateFormatWithShortDate, ptGridFormatType.DateFormatShortTimeOnly
                    If isDate Then
                        If formatType = ptGridFormatType.DateFormatWithShortDate Then
                            formatString = Utilities.Conversion.DateTimeShortStrFormat(False)
                        Else
                            formatString = "t"
                        End If
                    End If
                ' The value's own text is looked up as a resource key, with the text itself as the
                ' fallback when no resource exists.
                Case ptGridFormatType.ResourceDisplayString
                    result = Main.Main.Strings.GetValueWithDefault(cellValue.ToString, cellValue.ToString)
                ' The resolved format is also written to displayFormatString, which the caller
                ' passes ByRef.
                Case ptGridFormatType.ResourceFormatString
                    If Not String.IsNullOrEmpty(resourceProperty) Then
                        Dim resourceFormat As String = Main.Main.Strings.GetValue(resourceProperty, False)
                        If Not String.IsNullOrEmpty(resourceFormat) Then
                            displayFormatString = resourceFormat
                            formatString = resourceFormat
                        End If
                    End If
            End Select

            ' Numbers and dates go through the application's formatting helpers; anything else
            ' uses formatString as a composite pattern for String.Format.
            If Not String.IsNullOrEmpty(formatString) Then
                If isNumber Then
                    result = Utilities.Format.DoubleToStr(CDbl(cellValue), formatString)
                ElseIf isDate Then
                    result = Utilities.Conversion.DateTimeToStr(CDate(cellValue), formatString)
                Else
                    result = String.Format(formatString, cellValue)
                End If
            End If
        End If
        Return result
    End Function

    Public Sub setBandSortImage(ByRef band As BandedGrid.GridBand, ByVal sort As DevExpress.Data.ColumnSortOrder)
        ' Any order other than ascending or descending, such as None, clears the band's image; the
        ' image sits at the far end of the header.
        Select Case sort
            Case DevExpress.Data.ColumnSortOrder.Ascending
                band.ImageIndex = 1
            Case DevExpress.Data.ColumnSortOrder.Descending
                band.ImageIndex = 0
            Case Else
                band.ImageIndex = -1
        End Select
        band.ImageAlignment = StringAlignment.Far
    End Sub

    Public Property Resizing() As Boolean
        Get
            Return m_blnResizing
        End Get
        Set(ByVal value As Boolean)
            m_blnResizing = value
        End Set
    End Property
    Private m_blnResizing As Boolean = False

    ''' <summary>
    ''' While True, RaiseCustomDrawBandHeader leaves band headers to the default painter.
    ''' </summary>
    Public Property ShowingPopup() As Boolean
        Get
            Return m_showingPopup
        End Get
        Set(ByVal value As Boolean)
            m_showingPopup = value
        End Set
    End Property
    Private m_showingPopup As Boolean = False

    ''' <summary>
    ''' The parameterless form lets the grid recompute its auto width before the band padding is
    ''' added.
    ''' </summary>
    Public Overrides Sub BestFitColumns()
        BestFitColumns(False)
    End Sub
    Public Overloads Sub BestFitColumns(setColAutoWidthAfterFit As Boolean)
        '10918 -Keep best fit in UI thread
        If GridControl IsNot Nothing AndAlso GridControl.InvokeRequired Then
            ' Invoke blocks until the fit has finished on the grid's thread, and Exit Sub stops
            ' the rest from running a second time here.
            GridControl.Invoke(New Action(Of Boolean)(AddressOf BestFitColumns), New Object() {setColAutoWidthAfterFit})
            Exit Sub
        End If
        MyBase.BestFitColumns()

        ' The auto-width decision runs exactly once: before the padding and detail relayout, or
        ' after them when setColAutoWidthAfterFit is True. `?.` skips it when there is no grid
        ' control.
        If Not setColAutoWidthAfterFit Then CType(GridControl, PTGridDE)?.SetColumnAutoWidthBasedOnGridWidth()


        If DataSourceDataTable IsNot Nothing Then
            Try
                For Each c As DataColumn In DataSourceDataTable.Columns
                    ' A column carrying both bestFitPaddingWidth and bandDepthKey widens its band
                    ' by that padding after the fit. Example: a band at 120 px after fitting, with
                    ' padding 8, ends at 128; several columns naming the same band add their
                    ' paddings together.
                    If c.ExtendedProperties.ContainsKey("bestFitPaddingWidth") AndAlso c.ExtendedProperties.ContainsKey(
                        "bandDepthKey") Then
                        Dim bandKey As String = CStr(c.ExtendedProperties.Item("bandDepthKey"))
                        Dim paddingWidth As Integer = CInt(c.ExtendedProperties.Item("bestFitPaddingWidth"))

                        Dim band As BandedGrid.GridBand = Nothing
                        If BandCollection.TryGetValue(bandKey, band) Then
                            band.Width += paddingWidth
                        End If
                    End If
                Next
            Catch ex As System.Exception
                ' A failing column stops the padding loop, but the detail relayout and the expand
                ' below still run.
                LogErrorMsgWithGridName("BestFit error", ex)
            End Try
        End If
        ' Detail views are relaid out, and rows that were expanded are collapsed and reopened so
        ' their details follow the new widths; collapsed rows stay collapsed.
        UpdateDetailViewsLayout()
        ExpandAllRows(True, True)

        If setColAutoWidthAfterFit Then CType(GridControl, PTGridDE)?.SetColumnAutoWidthBasedOnGridWidth()

    End Sub

    Private m_style As workspace.PTGridStyle
    ''' <summary>
    ''' Setting a non-Nothing style reapplies it at once through UpdateStyle. Only an assignment
    ''' made while the field is still Nothing marks the style as initialised, and that happens after
    ''' UpdateStyle has run, so the first assignment repaints without best-fitting and later font
    ''' changes best-fit.
    ''' </summary>
    Public Property Style() As workspace.PTGridStyle
        Get
            Return m_style
        End Get
        Set(ByVal value As workspace.PTGridStyle)
            Dim initial As Boolean = (m_style Is Nothing)
            m_style = value
            If value IsNot Nothing Then
                UpdateStyle()
            End If
            If initial Then
                m_styleInitialized = True
            End If
        End Set
    End Property

    Private m_styleInitialized As Boolean = False

    ''' <summary>
    ''' These hold copies of the last applied fonts and colours; UpdateStyle compares against them
    ''' so that unchanged settings cause no reassignment, repaint or best-fit.
    ''' </summary>
    Private _SaveRowFont As Font
    Public Property SaveRowFont() As Font
        Get
            Return _SaveRowFont
        End Get
        Set(ByVal value As Font)
            _SaveRowFont = value
        End Set
    End Property
    Private _SaveHeaderFont As Font
    Public Property SaveHeaderFont() As Font
        Get
            Return _SaveHeaderFont
        End Get
        Set(ByVal value As Font)
            _SaveHeaderFont = value
        End Set
    End Property
    Private _SaveEmptyBackColor As Color?
    Public Property SaveEmptyBackColor() As Color?
        Get
            Return _SaveEmptyBackColor
        End Get
        Set(ByVal value As Color?)
            _SaveEmptyBackColor = value
        End Set
    End Property
    Private _SaveHeaderPanelBackColor As Color?
    Public Property SaveHeaderPanelBackColor() As Color?
        Get
            Return _SaveHeaderPanelBackColor
        End Get
        Set(ByVal value As Color?)
            _SaveHeaderPanelBackColor = value
        End Set
    End Property
    Private _SaveHeaderPanelBorderColor As Color?
    Public Property SaveHeaderPanelBorderColor() As Color?
        Get
            Return _SaveHeaderPanelBorderColor
        End Get
        Set(ByVal value As Color?)
            _SaveHeaderPanelBorderColor = value
        End Set
    End Property

    Protected ReadOnly Property DataSourceDataTable As System.Data.DataTable
        Get
            ' Returns the table behind a BindingSource whose DataSource is a DataTable, or behind
            ' a DataView. Any other source, including a DataTable bound directly, gives Nothing,
            ' and members that check for it then skip their work.
            Dim bs As BindingSource = TryCast(DataSource, BindingSource)
            If bs IsNot Nothing Then
                Return TryCast(bs.DataSource, System.Data.DataTable)
            End If

            Dim dv As DataView = TryCast(DataSource, DataView)
            If dv IsNot Nothing Then
                Return dv.Table
            End If
            Return Nothing
        End Get
    End Property

    Protected Overrides ReadOnly Property ViewName() As String
        Get
            Return UseViewName
        End Get
    End Property

    ''' <summary>
    ''' Supplies the options class that the OptionsView property below casts to; a different options
    ''' type would make that property return Nothing.
    ''' </summary>
    Protected Overrides Function CreateOptionsView() As ColumnViewOptionsView
        Return New PTGridDEBandedGridOptionsView
    End Function
    'overriden to set the detail views layout
    Protected Overrides Sub OnColumnWidthChanged(ByVal column As DevExpress.XtraGrid.Columns.GridColumn)
        ' Details are relaid out before the base handling of the width change runs.
        UpdateDetailViewsLayout()
        MyBase.OnColumnWidthChanged(column)
    End Sub

    Protected Overrides Sub OnBandWidthChanged(ByVal band As BandedGrid.GridBand)
        ' A band without columns only relays out its details.
        If band.Columns.Count > 0 Then
            'only add scrollbar space if the band width changed is the last (visible) band
            '  this fixes the problem where when the first band was widened, it was adding extra space causing
            '  horizontal scrollbar to appear
            If Bands.Contains(band) AndAlso band.Index >= Bands.VisibleBandCount - 1 Then
                ' Resizing the last visible band turns ColumnAutoWidth off and widens its first
                ' column by 5 pixels; the grid control then decides again whether auto width
                ' should apply.
                OptionsView.ColumnAutoWidth = False
                band.Columns(0).Width += 5
            End If
            ' The grid control must be a PTGridDE, or the cast throws.
            If GridControl IsNot Nothing Then CType(GridControl, PTGridDE).SetColumnAutoWidthBasedOnGridWidth()
        End If

        UpdateDetailViewsLayout()
        MyBase.OnBandWidthChanged(band)
    End Sub

    ''' <summary>
    ''' Matches ExpandAllRows(Boolean, Boolean) so that call can be marshalled with Invoke.
    ''' </summary>
    Private Delegate Sub dlgExpand(ByVal condenseFirst As Boolean, ByVal onlyIfPreviouslyExpanded As Boolean)

    ''' <summary>
    ''' Example: (True, True) collapses and reopens only the rows that were already expanded, while
    ''' (False, False) opens every data row. Calls from other threads block until the grid's thread
    ''' has finished.
    ''' </summary>
    Protected Overloads Sub ExpandAllRows(ByVal condenseFirst As Boolean, ByVal onlyIfPreviouslyExpanded As Boolean)
        If GridControl IsNot Nothing Then
            If GridControl.InvokeRequired Then
                GridControl.Invoke(New dlgExpand(AddressOf ExpandAllRows), condenseFirst, onlyIfPreviouslyExpanded)
                Exit Sub
            End If
            'expand all rows
            Try
                BeginUpdate()
                For i As Integer = 0 To DataRowCount - 1
                    ' Row handles 0 to DataRowCount − 1 are the data rows, so group rows are not
                    ' touched.
                    If Not onlyIfPreviouslyExpanded OrElse GetMasterRowExpanded(i) Then
                        If condenseFirst Then SetMasterRowExpanded(i, False)
                        SetMasterRowExpanded(i, True)
                    End If
                Next
                'always update detail views layout after expanding rows
            Finally
                EndUpdate()
            End Try
            ' Detail layout is synced once, after the update batch is closed.
            UpdateDetailViewsLayout()
        End If
    End Sub

    Public Overloads Sub ExpandAllRows()
        ExpandAllRows(False, False)
    End Sub

    Protected Overrides Sub RaiseMasterRowExpanded(ByVal rowHandle As Integer, ByVal relationIndex As Integer)
        ' When a detail opens, the master's first visible column gets a minimum width of the
        ' detail's first-column minimum plus the detail's level indent, indicator width and the
        ' client area's left offset, so the master column is at least as wide as the space the
        ' detail's first column needs.
        Dim detailView As DevExpress.XtraGrid.Views.Base.ColumnView = CType(GetDetailView(rowHandle, relationIndex), DevExpress.XtraGrid.Views.Base.ColumnView)
        Dim vi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo = CType(detailView.GetViewInfo, DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo)
        'scrollbar width increases by 17, yet the detail band will be scrolled right by zero, not 17.
        'the indicator width also appears to increase by 17
        'putting an extra pixel to compensate for the extra space.
        Dim addonForScrollBar As Integer
        addonForScrollBar = vi.ViewRects.Client.X - vi.ViewRects.Bounds.X
        ' Example: a detail MinWidth of 50, indent 20, indicator 15 and an offset of 1 give a
        ' MinWidth of 86.
        VisibleColumns.Item(0).MinWidth = detailView.VisibleColumns.Item(0).MinWidth + vi.LevelIndent + vi.ViewRects.IndicatorWidth + addonForScrollBar
        MyBase.RaiseMasterRowExpanded(rowHandle, relationIndex)
    End Sub

    ''' <summary>
    ''' Uses the same visible-row walk as UpdateDetailViewsLeftCoord, but recurses: each detail view
    ''' relays out and then updates its own details, so nested levels follow the master. Details
    ''' that are not of this class are skipped.
    ''' </summary>
    Protected Overridable Sub UpdateDetailViewsLayout()
        If OptionsView.AutoSynchronizeDetailsLayout Then
            Try
                BeginUpdate()
                Dim r As Integer = TopRowIndex
                Dim rowHandle As Integer = GetVisibleRowHandle(r)
                Do While rowHandle <> Integer.MinValue
                    For i As Integer = 0 To GetRelationCount(rowHandle) - 1
                        Dim view As PTGridDEBandedGridViewBase = TryCast(GetDetailView(rowHandle, i), PTGridDEBandedGridViewBase)
                        If view IsNot Nothing Then
                            view.LayoutChanged()
                            view.UpdateDetailViewsLayout()
                        End If
                    Next
                    rowHandle = GetNextVisibleRow(r)
                    r = GetVisibleIndex(rowHandle)
                Loop
            Finally
                EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Hides the base property with the PTGridDE options type; code that reaches the view through a
    ''' base-class reference still gets the base OptionsView.
    ''' </summary>
    Public ReadOnly Property OptionsView As PTGridDEBandedGridOptionsView
        Get
            Return TryCast(MyBase.OptionsView, PTGridDEBandedGridOptionsView)
        End Get
    End Property


    'tries to keep the individual bands at their minimum size, so that any excess
    '   space is given to the meat of the grid.
    'Since gridcolumns/gridbands are allowed to take up more space than they need, then resizing to their minimum size
    'is problematic
    Private Sub setMinimumWidths()
        ' Measures each visible band's caption in the header font. The minimum is that width plus
        ' 4, plus 20 more when the band's first column allows sorting; for example, a 60 px
        ' caption on a sortable band gets a MinWidth of 84. A band without columns, or whose
        ' measurement fails, keeps its old minimum.
        Dim graphicsinfo As New DevExpress.Utils.Drawing.GraphicsInfo

        Try
            ' A graphics object from GraphicsInfo is borrowed only for measuring and released in
            ' Finally.
            Dim gr As Graphics = graphicsinfo.AddGraphics(Nothing)
            For Each band As BandedGrid.GridBand In BandCollection.Values
                If band.Visible Then
                    Try
                        Dim sz As Size = gr.MeasureString(band.Caption, Style.fontHeader.ToFont).ToSize
                        Dim width As Integer = sz.Width
                        If band.Columns.Item(0).OptionsColumn.AllowSort Then width += 20
                        band.MinWidth = width + 4
                    Catch
                    End Try
                End If
            Next
        Finally
            graphicsinfo.ReleaseGraphics()
        End Try

    End Sub

    ''' <summary>
    ''' After a dragged column or band is dropped, expanded rows are collapsed and reopened so their
    ''' details follow the new layout.
    ''' </summary>
    Protected Overrides Sub RaiseDragObjectDrop(e As DragObjectDropEventArgs)
        MyBase.RaiseDragObjectDrop(e)
        ExpandAllRows(True, True)
    End Sub

    ''' <summary>
    ''' Called when the workspace language changes. It re-captions bands, columns and both menus
    ''' from resources, reapplies summary formats, and then recomputes band minimum widths, since
    ''' caption lengths have changed.
    ''' </summary>
    Protected Sub UpdateLanguage()
        UpdateBandsCaption(Bands)
        UpdateMenuItemsCaptions(ContextMenu.Items)
        UpdateMenuItemsCaptions(HeaderContextMenu.Items)
        If DataSourceDataTable IsNot Nothing Then
            For Each c As DataColumn In DataSourceDataTable.Columns
                SetSummaryInfo(c)
            Next
        End If
        setMinimumWidths()
    End Sub

    'set the Summary property for a gridview column
    Private Sub SetSummaryInfo(ByVal col As DataColumn)
        ' The lookup by field name gives Nothing when the view has no column for this DataColumn,
        ' and the summary is then skipped.
        Dim gc As BandedGrid.BandedGridColumn = Columns(col.ColumnName)
        If gc IsNot Nothing Then SetSummaryInfo(col, gc)
    End Sub

    Protected Shared Sub SetSummaryInfo(ByVal col As DataColumn, gc As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn)
        ' Columns whose DataColumn has no summaryInfo, or whose grid column has no SummaryItem,
        ' keep their current summary; the format goes through DetokenizeValue before use.
        Dim summaryinfo As PTGridDEView.SummaryInfo = CType(col.ExtendedProperties.Item("summaryInfo"), PTGridDEView.SummaryInfo)
        If summaryinfo IsNot Nothing Then
            If gc?.SummaryItem IsNot Nothing Then
                gc.SummaryItem.DisplayFormat = Main.Main.Strings.DetokenizeValue(summaryinfo.Format)
                gc.SummaryItem.FieldName = summaryinfo.FieldName
                gc.SummaryItem.SummaryType = summaryinfo.SummaryType
            End If
        End If
    End Sub

    Private Sub UpdateBandsCaption(ByRef bnds As BandedGrid.GridBandCollection)
        If bnds IsNot Nothing Then
            ' Captions come from resources keyed by band Name and column FieldName, and child
            ' bands are handled, recursively, before the band's own columns.
            For Each b As BandedGrid.GridBand In bnds
                If b.Name IsNot Nothing AndAlso b.Name.Length > 0 Then
                    b.Caption = Main.Main.Strings.GetValue(b.Name)
                End If
                If Not String.IsNullOrEmpty(b.Caption) Then
                    ' Line breaks and runs of whitespace collapse to single spaces so headers stay
                    ' on one line, e.g. "Open\r\nPrice" becomes "Open Price".
                    b.Caption = System.Text.RegularExpressions.Regex.Replace(b.Caption.Replace(vbLf, " ").Replace(vbCr, " "), "\s+", " ")
                End If

                If b.Children IsNot Nothing AndAlso b.Children.Count > 0 Then
                    UpdateBandsCaption(b.Children)
                End If
                For Each c As GridColumn In b.Columns
                    If c.FieldName.Length > 0 Then
                        c.Caption = Main.Main.Strings.GetValue(c.FieldName)
                    End If
                    If Not String.IsNullOrEmpty(c.Caption) Then
                        c.Caption = System.Text.RegularExpressions.Regex.Replace(c.Caption.Replace(vbLf, " ").Replace(vbCr, " "), "\s+", " ")
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' A Tag made of space-separated resource keys becomes a breadcrumb caption: keys "a b c" give
    ''' text(a) &gt; text(b) &gt; text(c). Items without a Tag keep their text, and submenus are
    ''' processed whether or not the parent item has a Tag.
    ''' </summary>
    Private Sub UpdateMenuItemsCaptions(ByRef menuItems As ToolStripItemCollection)
        If menuItems IsNot Nothing Then
            For Each mi As ToolStripItem In menuItems
                If mi.Tag IsNot Nothing AndAlso mi.Tag.ToString.Length > 0 Then
                    Dim ss As String = mi.Tag
                    mi.Text = ""
                    ' Each pass takes the key before the first space, appends its text and " > ",
                    ' and keeps what follows; the last key is added below without a separator.
                    If ss.Contains(" ") Then
                        Do While ss.Contains(" ")
                            mi.Text += Main.Main.Strings.GetValue(ss.Substring(0, ss.IndexOf(" ")).Trim) & " > "
                            Try
                                ss = ss.Substring(ss.IndexOf(" ") + 1)
                            Catch ex As System.Exception
                                ss = ""
                            End Try
                        Loop
                    End If
                    If Not String.IsNullOrEmpty(ss) Then
                        mi.Text += Main.Main.Strings.GetValue(ss)
                    End If
                    ' Line breaks coming from resources are flattened, and the caption is trimmed
                    ' at both ends.
                    mi.Text = mi.Text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim
                End If

                If TypeOf (mi) Is ToolStripMenuItem Then
                    Dim m As ToolStripMenuItem = CType(mi, ToolStripMenuItem)
                    If m.HasDropDownItems Then
                        UpdateMenuItemsCaptions(m.DropDownItems)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Called when the workspace style changes and whenever Style is assigned; it needs m_style to
    ''' be set. Each font and colour is compared with its saved copy and applied only when
    ''' different. Any change repaints, and a font change also best-fits once the style counts as
    ''' initialised. BeginDataUpdate and EndDataUpdate bracket the work.
    ''' </summary>
    Protected Overridable Sub UpdateStyle()
        'update rows
        Me.BeginDataUpdate()
        Try
            ' A failure while refreshing rows is ignored, so the style is still applied.
            RefreshRows(False, False)
        Catch ex As Exception

        End Try
        Dim mustBestFit As Boolean = False
        Dim mustRePaint As Boolean = False

        'row style
        Dim rowFont As workspace.PTXmlFont = m_style.fontRow
        ' The first run, with no saved font, always applies the font; the saved copy is a new Font
        ' carrying the XML style.
        If SaveRowFont Is Nothing OrElse SaveRowFont <> rowFont Then
            Appearance.Row.Font = rowFont.ToFont
            SaveRowFont = New Font(rowFont.ToFont, rowFont.style)
            mustBestFit = True
            mustRePaint = True
        End If
        If rowFont.foreColor IsNot Nothing AndAlso Appearance.Row.ForeColor <> rowFont.foreColor Then
            Appearance.Row.ForeColor = rowFont.foreColor.ToColor
            mustRePaint = True
        End If

        'header style
        Dim headerFont As workspace.PTXmlFont = m_style.fontHeader
        If SaveHeaderFont Is Nothing OrElse SaveHeaderFont <> headerFont Then
            Me.Appearance.BandPanel.Font = headerFont.ToFont
            RefreshBandList()
            SaveHeaderFont = New Font(headerFont.ToFont, headerFont.style)
            mustBestFit = True
            mustRePaint = True
        End If

        If headerFont.foreColor IsNot Nothing AndAlso Appearance.BandPanel.ForeColor <> headerFont.foreColor Then
            Appearance.BandPanel.ForeColor = headerFont.foreColor.ToColor
            mustRePaint = True
        End If

        'empty backcolor style
        Dim backColorEmpty As workspace.PTXmlColor = m_style.backColorEmpty
        ' Colours are compared as Color values, and the first run, with nothing saved, always
        ' applies them.
        If Not SaveEmptyBackColor.HasValue OrElse SaveEmptyBackColor <> backColorEmpty.ToColor Then
            Appearance.Empty.BackColor = backColorEmpty.ToColor
            SaveEmptyBackColor = backColorEmpty.ToColor
            mustRePaint = True
        End If

        'bandedheader panelbackcolor style
        Dim backColorHeaderPanel As workspace.PTXmlColor = m_style.backColorHeaderPanel
        If Not SaveHeaderPanelBackColor.HasValue OrElse SaveHeaderPanelBackColor <> backColorHeaderPanel.ToColor Then
            Appearance.HeaderPanel.BackColor = m_style.backColorHeaderPanel.ToColor
            SaveHeaderPanelBackColor = m_style.backColorHeaderPanel.ToColor
            mustRePaint = True
        End If

        'bandedheader panel border style
        Dim windowStyleControlBorderColor As workspace.PTWindowStyle = Main.Main.workspace.styles.window
        Dim headerPanelBorderColor As workspace.PTXmlColor = windowStyleControlBorderColor.controlBorderColor
        If Not SaveHeaderPanelBorderColor.HasValue OrElse SaveHeaderPanelBorderColor <> headerPanelBorderColor.ToColor Then
            Appearance.HeaderPanel.BorderColor = windowStyleControlBorderColor.controlBorderColor.ToColor
            SaveHeaderPanelBorderColor = windowStyleControlBorderColor.controlBorderColor.ToColor
            mustRePaint = True
        End If

        If mustRePaint Then
            ' `And` evaluates both parts; before the style counts as initialised, a font change
            ' repaints but does not best-fit.
            If (mustBestFit And m_styleInitialized) Then BestFitColumns()
            Invalidate()
        End If

        EndDataUpdate()
    End Sub

#Region "filter editor customizations"

    ''' <summary>
    ''' Restyles the filter editor when it is created. The inner panel and the OK, Cancel and Apply
    ''' buttons are reached by private field name through GetNonPublicFieldByName, so these names
    ''' have to match the filter builder's fields. The filter control then gets workspace colours,
    ''' this view's filter menu, and handlers for its value editors and its menu.
    ''' </summary>
    Private Sub PTGridDEBandedGridViewBase_FilterEditorCreated(ByVal sender As Object,
                                                               e As FilterControlEventArgs) Handles Me.FilterEditorCreated
        'style the dialog
        Dim fb As FilterBuilder = e.FilterBuilder
        ' The dialog panel takes the row fore colour over the summary background gradient.
        Dim pnlControls As DevExpress.XtraEditors.PanelControl = fb.GetNonPublicFieldByName(Of DevExpress.XtraEditors.PanelControl)("controlsPanel")
        pnlControls.Appearance.ForeColor = Style.fontRow.foreColor.ToColor
        pnlControls.Appearance.BackColor = Style.backColorSummaryTop.ToColor
        pnlControls.Appearance.BackColor2 = Style.backColorSummaryBottom.ToColor

        ApplyButtonStyle(fb.GetNonPublicFieldByName(Of DevExpress.XtraEditors.SimpleButton)("sbOK"))
        ApplyButtonStyle(fb.GetNonPublicFieldByName(Of DevExpress.XtraEditors.SimpleButton)("sbCancel"))
        ApplyButtonStyle(fb.GetNonPublicFieldByName(Of DevExpress.XtraEditors.SimpleButton)("sbApply"))

        'style the control
        Dim fc As DevExpress.XtraEditors.FilterControl = e.FilterControl
        fc.ContextMenuStrip = m_filterContextMenu
        fc.Appearance.BackColor = Main.Main.workspace.styles.mainForm.backColor.ToColor
        With Style.filterEditorStyle
            fc.AppearanceGroupOperatorColor = .groupOperatorColor.ToColor
            fc.AppearanceFieldNameColor = .fieldNameColor.ToColor
            fc.AppearanceOperatorColor = .operatorColor.ToColor
            fc.AppearanceValueColor = .valueColor.ToColor
            fc.AppearanceEmptyValueColor = .emptyValueColor.ToColor
            fc.AppearanceTreeLine.ForeColor = .treelineColor.ToColor
        End With
        AddHandler fc.BeforeShowValueEditor, AddressOf OnBeforeShowFilterValueEditor
        AddHandler fc.ShowFilterControlMenu, AddressOf OnShowFilterMenu
    End Sub

    Private m_filterContextMenu As New PTContextMenuStrip
    ''' <summary>
    ''' Cancels the built-in menu and shows the same entries in a PTContextMenuStrip. Each item
    ''' keeps its caption, image and enabled state, and stores the original item in Tag so a click
    ''' can be forwarded. The strip is cleared and rebuilt every time it opens.
    ''' </summary>
    Private Sub OnShowFilterMenu(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventArgs)
        e.Cancel = True
        m_filterContextMenu.Items.Clear()
        ' Only the first level of items is copied; a nested submenu becomes a single plain item.
        For Each dxItem As DevExpress.Utils.Menu.DXMenuItem In CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items
            Dim newItem As New ToolStripMenuItem(dxItem.Caption, dxItem.Image, AddressOf OnFilterMenuItemClick)
            newItem.Enabled = dxItem.Enabled
            newItem.Tag = dxItem
            m_filterContextMenu.Items.Add(newItem)
        Next

        CType(m_filterContextMenu, ToolStripDropDown).Show(CType(sender, DevExpress.XtraEditors.FilterControl), e.Point)
    End Sub

    ''' <summary>
    ''' Forwards the click to the original item, so the filter control runs its own action for it.
    ''' </summary>
    Private Sub OnFilterMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim item As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim dxItem As DevExpress.Utils.Menu.DXMenuItem = CType(item.Tag, DevExpress.Utils.Menu.DXMenuItem)
        dxItem.GenerateClickEvent()
    End Sub

    ''' <summary>
    ''' Buttons get a 3D border, the window style's button back colour and the grid's row fore
    ''' colour.
    ''' </summary>
    Private Sub ApplyButtonStyle(ByVal btn As DevExpress.XtraEditors.BaseButton)
        With btn
            .ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D
            .Appearance.BackColor = Main.Main.workspace.styles.window.buttonBackColor.ToColor
            .Appearance.ForeColor = Style.fontRow.foreColor.ToColor
        End With
    End Sub
    Private Sub OnBeforeShowFilterValueEditor(ByVal sender As Object,
                                              ByVal e As DevExpress.XtraEditors.Filtering.ShowValueEditorEventArgs)
        ' Value editors inside the filter control take the window style's text box colours.
        Dim windowStyle As workspace.PTWindowStyle = Main.Main.workspace.styles.window
        e.Editor.Properties.Appearance.ForeColor = windowStyle.textBoxFont.foreColor.ToColor
        e.Editor.Properties.Appearance.BackColor = windowStyle.textBoxBackColor.ToColor
    End Sub

    Private Sub PTGridDEBandedGridViewBase_ShowFilterPopupCheckedListBox(ByVal sender As Object,
                                                                         e As FilterPopupCheckedListBoxEventArgs) Handles Me.ShowFilterPopupCheckedListBox
        ' The combo is styled right away, and its Popup event is hooked so the list inside it can
        ' be custom-drawn once the popup exists.
        ApplyComboBoxStyle(e.CheckedComboBox)
        AddHandler e.CheckedComboBox.Popup, AddressOf OnFilterPopupCheckedListBoxOpened
    End Sub

    ''' <summary>The opened filter list draws its highlighted items in the window style.</summary>
    Private Sub OnFilterPopupCheckedListBoxOpened(ByVal sender As Object, ByVal e As EventArgs)
        ' When sender is not a PopupContainerEdit or has no popup control, nothing is hooked. Only
        ' list boxes that are direct children of the popup control receive the DrawItem handler.
        Dim edit As PopupContainerEdit = TryCast(sender, PopupContainerEdit)
        If edit Is Nothing OrElse edit.Properties.PopupControl Is Nothing Then Return
        For Each list As BaseListBoxControl In edit.Properties.PopupControl.Controls.OfType(Of BaseListBoxControl)()
            AddHandler list.DrawItem, AddressOf OnDrawFilterPopupDropDownItem
        Next
    End Sub

    Private Sub OnDrawFilterPopupDropDownItem(ByVal sender As Object, ByVal e As ListBoxDrawItemEventArgs)
        ' Selected or hot items get the window style's drop-down highlight back colour and the row
        ' fore colour; other items keep the default look.
        If (e.State And DrawItemState.Selected) <> 0 OrElse (e.State And DrawItemState.HotLight) <> 0 Then
            e.Appearance.BackColor = Main.Main.workspace.styles.window.dropDownHighlightColor.ToColor
            e.Appearance.ForeColor = Style.fontRow.foreColor.ToColor
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Editor text uses the grid's row font and colour, while the drop-down uses the window style's
    ''' text box look; a Nothing item is ignored.
    ''' </summary>
    Protected Sub ApplyComboBoxStyle(ByVal cb As DevExpress.XtraEditors.Repository.RepositoryItemPopupBase)
        If cb IsNot Nothing Then
            Dim windowStyle As workspace.PTWindowStyle = Main.Main.workspace.styles.window
            With cb
                .Appearance.Font = Style.fontRow.ToFont
                .Appearance.ForeColor = Style.fontRow.foreColor.ToColor
                .AppearanceDropDown.BackColor = windowStyle.textBoxBackColor.ToColor
                .AppearanceDropDown.Font = windowStyle.textBoxFont.ToFont
                .AppearanceDropDown.ForeColor = windowStyle.textBoxFont.foreColor.ToColor
                ' The PT combo box takes the window style for its scroll bars; the PT filter combo
                ' takes it for both its scroll bars and its window.
                If TypeOf (cb) Is PTDevxRepositoryItemComboBox Then
                    CType(cb, PTDevxRepositoryItemComboBox).ScrollBarStyle = windowStyle
                End If
                If TypeOf (cb) Is PTDevxRepositoryItemFilterComboBox Then
                    Dim pt As PTDevxRepositoryItemFilterComboBox = CType(cb, PTDevxRepositoryItemFilterComboBox)
                    pt.ScrollBarStyle = windowStyle
                    pt.WindowStyle = windowStyle
                End If
            End With
        End If
    End Sub
#Region "indicator symbols"
    ''' <summary>
    ''' For indicator cells that have an image, the default indicator is drawn first, and a
    ''' right-pointing triangle in the window text box colour is then filled inside it, inset by
    ''' half the space the image leaves free.
    ''' </summary>
    Private Sub PTGridDEBandedGridViewBase_CustomDrawRowIndicator(ByVal sender As Object, e As RowIndicatorCustomDrawEventArgs) Handles Me.CustomDrawRowIndicator

        If e.Info.IsRowIndicator Then
            Dim imgIndex As Integer = e.Info.ImageIndex
            If imgIndex >= 0 Then
                e.Handled = True
                e.Painter.DrawObject(e.Info)
                ' ImageCollection must be a WinForms ImageList here, or the size lookup fails.
                Dim cell As System.Windows.Forms.ImageList = TryCast(e.Info.ImageCollection, System.Windows.Forms.ImageList)
                Dim sz As SizeF = cell.Images.Item(imgIndex).PhysicalDimension
                ' Example: 20×18 bounds and a 10×10 image give stepX = 5 and stepY = 4, so the
                ' points are (L+5, T+4), (L+5, B−4) and (R−5, T+8).
                Dim stepX As Integer = CInt(Math.Ceiling((e.Bounds.Width - sz.Width) / 2))
                Dim stepY As Integer = CInt(Math.Ceiling((e.Bounds.Height - sz.Height) / 2))
                Dim p(2) As Point
                p(0) = New Point(e.Bounds.Left + stepX, e.Bounds.Top + stepY)
                p(1) = New Point(e.Bounds.Left + stepX, e.Bounds.Bottom - stepY)
                p(2) = New Point(e.Bounds.Right - stepX, e.Bounds.Top + 2 * stepY)
                Dim clr As Color
                clr = Main.Main.workspace.styles.window.textBoxFont.foreColor.ToColor
                Using s As New SolidBrush(clr)
                    e.Cache.Paint.FillPolygon(e.Graphics, s, p)
                End Using
            End If
        End If
    End Sub


#End Region

End Class
End Namespace
