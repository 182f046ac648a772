' Lists liquidity providers in a grid with one row per provider, filled from the hashtable
' returned by the remoting client's LiquidityProviders call. The constructors create the columns,
' OnLoadCore merges in the first rows, adds two context-menu items and subscribes to LP
' configuration updates so the rows are merged again on each change. The cell menu handler looks
' up the provider by its hidden LPID before relabelling the items, and the two click handlers use
' the same lookup to toggle the dealer state or open a configuration form. Cell drawing colours
' each row from the hidden integer flag columns.
Imports BridgeTraderConstants
Imports BridgeTraderStructures
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Config
Imports BridgeTraderInterfaces
Imports PTStrings.PTStrings
Imports ProtraderMessagebox.Messagebox
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace Forms
Public Class PTFormLiquidityProviders : Inherits PTForm

    ''' <summary>
    ''' Both constructors call DoOnCreate after InitializeComponent, so the grid columns exist
    ''' before OnLoadCore merges any rows; this overload also passes the workspace and dockable
    ''' flags to the base form.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()

    End Sub
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()
    End Sub

    ''' <summary>
    ''' Provider table stored by the latest InitializeTheRows; getLP searches it, and it stays
    ''' Nothing until the first load.
    ''' </summary>
    Private m_hashLPs As Hashtable

    ''' <summary>
    ''' The click handlers are wired in OnLoadCore. Each item's Tag is what the menu handler matches
    ''' on, because the Text is rewritten per row.
    ''' </summary>
    Private mMenuEnable As ToolStripMenuItem
    Private mMenuShowConfiguration As ToolStripMenuItem
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PtGridView.Style = Main.workspace.styles.grid
    End Sub
    Private Sub CreateGridColumns()

        ' Without a string table no columns are created at all.
        If mStrings Is Nothing Then Exit Sub

        Me.PtGridView.OptionsFilter.AllowFilterEditor = True
        ' Hidden key column: it matches grid rows to providers during merges and identifies the
        ' provider under the context menu.
        Me.PtGridView.CreateDataColumn("LPID", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        Me.PtGridView.CreateDataColumn("col.lp.name", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PtGridView.CreateDataColumn("col.lp.type", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PtGridView.CreateDataColumn("col.lp.connection.status", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PtGridView.CreateDataColumn("col.lp.route.status", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        ' Hidden integer copies of the provider flags. CustomDrawCell reads them, while the
        ' visible status columns hold translated text.
        Me.PtGridView.CreateDataColumn("service_ready", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PtGridView.CreateDataColumn("dealer_enabled", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        Me.PtGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)

    End Sub

    Private Sub PtGridView_ShowRowCellMenu(sender As Object, e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PtGridView.ShowRowCellMenu
        Try


            ' A handle of Integer.MinValue is treated as no data row under the menu.
            Dim RowIndex As Integer = PtGridView.MenuShownForRowHandle

            If RowIndex = Integer.MinValue Then
                Exit Sub
            End If
            Dim collection As ToolStripItemCollection = CType(sender, PTGridDEBandedGridViewBase).ContextMenu.Items

            'Find the record under right click
            Dim lpid As Integer = -1
            Dim route As lpRowStruct
            ' If the LPID cell cannot be read, lpid stays -1, and the loop below only changes
            ' items for a provider whose ID equals that.
            Try
                lpid = CInt(PtGridView.GetRowCellValue(RowIndex, "LPID"))
            Catch ex As Exception


            End Try

            ' Reads a fresh provider table rather than m_hashLPs, so the labels reflect the
            ' current dealer state.
            For Each entry As DictionaryEntry In Main.ptApplication.BTRemotingClient.LiquidityProviders()

                route = CType(entry.Value, lpRowStruct)

                If route.lpID = lpid Then
                    For Each item As ToolStripItem In collection
                        If CStr(item.Tag) = "Enabled" Then
                            ' The label offers the opposite of the current state: dealerEnabled 1
                            ' shows "Disable <name>", and any other value shows "Enable <name>".
                            If route.dealerEnabled = 1 Then
                                item.Text = "Disable " & route.lpName
                            Else
                                item.Text = "Enable " & route.lpName
                            End If
                            item.Visible = True
                        ElseIf CStr(item.Tag) = "Show Configuration" Then
                            item.Text = "Show Configuration for " & route.lpName
                            item.Visible = True
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Models.Application.ApplicationModel.logger.WriteToLog(ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Re-reads the provider table, finds the provider under the menu, then passes the inverted
    ''' dealer state to PTUpdateRoute.GetQueryString.
    ''' </summary>
    Public Sub MenuItemToggleEnabled_Click(sender As Object, e As EventArgs)
        Dim LPUpdate As New PTUpdateRoute(Main.ptApplication)
        Dim route As lpRowStruct
        Try
            Dim RowIndex As Integer = PtGridView.MenuShownForRowHandle

            If RowIndex = Integer.MinValue Then
                Exit Sub
            End If
            'Find the record under right click
            Dim lpid As Integer = -1
            Try
                lpid = CInt(PtGridView.GetRowCellValue(RowIndex, "LPID"))
            Catch ex As Exception

            End Try
            Dim hash As Hashtable = Main.ptApplication.BTRemotingClient.LiquidityProviders()
            Dim notFound As Boolean = False
            For Each entry As DictionaryEntry In hash
                route = CType(entry.Value, lpRowStruct)
                If route.lpID = lpid Then
                    ' notFound becomes True once the provider is found, so a False value after the
                    ' loop means no match and the click does nothing.
                    notFound = True
                    Exit For
                End If
            Next
            If Not notFound Then Return
            ' Only the value 1 counts as enabled: 1 requests 0, while 0 or any other value
            ' requests 1.
            If route.dealerEnabled = 1 Then
                LPUpdate.GetQueryString(lpid, 0)
            Else
                LPUpdate.GetQueryString(lpid, 1)
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.logger.WriteToLog(ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    Public Sub MenuItemToggleShowConfiguration_Click(sender As Object, e As EventArgs)
        Dim LPUpdate As New PTUpdateRoute(Main.ptApplication)
        Dim route As lpRowStruct

        Try

            Dim RowIndex As Integer = PtGridView.MenuShownForRowHandle
            If RowIndex = Integer.MinValue Then
                Exit Sub
            End If
            'Find the record under right click
            Dim lpid As Integer = -1
            Try
                lpid = CInt(PtGridView.GetRowCellValue(RowIndex, "LPID"))
            Catch ex As Exception

            End Try
            ' Opens a PTFormConfiguration in the workspace for every provider whose lpID matches
            ' the row, not only the first.
            For Each entry As DictionaryEntry In Main.ptApplication.BTRemotingClient.LiquidityProviders()
                route = CType(entry.Value, lpRowStruct)
                If route.lpID = lpid Then
                    Dim formconfig As New PTFormConfiguration(False, True, route.lpID)
                    Main.mainForm.OpenPTFormInWorkspace(formconfig, GetType(workspace.PTWorkspaceWinConfiguration))
                End If
            Next
        Catch ex As Exception
            Models.Application.ApplicationModel.logger.WriteToLog(ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    Private Sub AdjustControlPositions()

        Dim lb As New Label
        lb.AutoSize = True

    End Sub

    Private Sub LiquidityProvider_OnRouteUpdate()
        ' The update event can arrive when the form has no window handle or is already disposed;
        ' the rows are rebuilt only when it is live.
        If IsHandleCreated AndAlso Not IsDisposed Then
            InitializeTheRows()
        End If
    End Sub

    ''' <summary>
    ''' Builds one merge entry per LPID. Existing grid rows first get a match-only entry, and then
    ''' every provider in the fresh table overwrites its own entry with a match row plus an update
    ''' row flagged True. For example, with grid LPIDs 3 and 5 and providers 5 and 7, LPID 3 keeps
    ''' its match-only entry while 5 and 7 get update entries.
    ''' </summary>
    Private Sub InitializeTheRows()

        Dim lpID As Integer

        Dim rowsToMerge As New Dictionary(Of Integer, PTGridDEView.bulkMatchUpdateData)

        ' For an empty grid this is -1, so the first loop does not run.
        Dim rowCount As Integer = PtGridView.DataRowCount - 1
        Dim grdRow As PTGridRow

        For i As Integer = 0 To rowCount
            grdRow = New PTGridRow

            ' The loop index is used directly as the row handle, covering data rows 0 through
            ' DataRowCount - 1.
            lpID = CInt(PtGridView.GetRowCellValue(i, "LPID"))
            grdRow("LPID") = lpID

            rowsToMerge(lpID) = New PTGridDEView.bulkMatchUpdateData(grdRow)

        Next

        ' Stored so that getLP can later search the same snapshot the grid was built from.
        m_hashLPs = Main.ptApplication.BTRemotingClient.LiquidityProviders()

        For Each entry As DictionaryEntry In m_hashLPs
            Dim lp As lpRowStruct = CType(entry.Value, lpRowStruct)
            Dim matchrow As New PTGridRow
            matchrow("LPID") = lp.lpID

            Dim updaterow As New PTGridRow
            Me.UpdateRow(updaterow, lp)
            rowsToMerge(lp.lpID) = New PTGridDEView.bulkMatchUpdateData(matchrow, updaterow, True)

        Next

        ' The rows are merged in a single call after both passes have filled the dictionary.
        PtGridView.MergeData(rowsToMerge.Values.ToList(), False)

    End Sub

    ''' <summary>
    ''' Linear search by ID. It returns a default lpRowStruct when the table is Nothing or has no
    ''' such provider.
    ''' </summary>
    Private Function getLP(id As Integer) As lpRowStruct
        Dim lp As New lpRowStruct
        If Not m_hashLPs Is Nothing Then
            For Each entry As DictionaryEntry In m_hashLPs
                lp = CType(entry.Value, lpRowStruct)
                If lp.lpID = id Then Return lp
            Next
        End If
        Return New lpRowStruct
    End Function

    ''' <summary>
    ''' A dealer_enabled value of 0 greys and italicises the whole row. Otherwise the row is green,
    ''' and the connection status cell turns red and bold when service_ready is 0. For example,
    ''' dealer 1 with service 0 gives a green row whose status cell is red.
    ''' </summary>
    Private Sub PtGridView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridView.CustomDrawCell
        If e.RowHandle <> Integer.MinValue Then
            If CInt(PtGridView.GetRowCellValue(e.RowHandle, "dealer_enabled")) = 0 Then
                e.Appearance.ForeColor = Drawing.Color.Gray
                e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Italic)
            Else
                e.Appearance.ForeColor = Drawing.Color.Green
                If e.Column.FieldName = "col.lp.connection.status" AndAlso CInt(PtGridView.GetRowCellValue(e.RowHandle, "service_ready")) = 0 Then
                    e.Appearance.ForeColor = Drawing.Color.Red
                    e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Bold)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies one provider into a grid row. Each status text is chosen by 0 versus any non-zero
    ''' value and then translated, e.g. serviceReady 0 gives the translation of "status.lp.down".
    ''' </summary>
    Private Sub UpdateRow(row As PTGridRow, ByRef lpRow As lpRowStruct)

        row("LPID") = lpRow.lpID
        row("col.lp.name") = lpRow.lpName
        ' The transaction type is first turned into a string key and then translated.
        row("col.lp.type") = mStrings.GetValue(Main.ptApplication.getLPTxnTypeString(lpRow.txnType))

        row("service_ready") = lpRow.serviceReady
        If lpRow.serviceReady = 0 Then
            row("col.lp.connection.status") = mStrings.GetValue("status.lp.down")
        Else
            row("col.lp.connection.status") = mStrings.GetValue("status.lp.up")
        End If

        row("dealer_enabled") = lpRow.dealerEnabled
        If lpRow.dealerEnabled = 0 Then
            row("col.lp.route.status") = mStrings.GetValue("status.lp.off")
        Else
            row("col.lp.route.status") = mStrings.GetValue("status.lp.on")
        End If
    End Sub

    Private Sub DoOnCreate()

        CreateGridColumns()

    End Sub

    ''' <summary>
    ''' The form title comes from the "title.routes" entry in the string table.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return Me.mStrings.GetValue("title.routes")
        End Get
    End Property

    ''' <summary>
    ''' The rows are filled before the menu items are added and before the update handler is
    ''' attached.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        AdjustControlPositions()
        InitializeTheRows()
        mMenuEnable = New ToolStripMenuItem("Enabled", Nothing, AddressOf MenuItemToggleEnabled_Click)
        mMenuEnable.Tag = "Enabled"
        PtGridView.ContextMenu.Items.Add(mMenuEnable)

        mMenuShowConfiguration = New ToolStripMenuItem("Show Configuration", Nothing, AddressOf MenuItemToggleShowConfiguration_Click)
        mMenuShowConfiguration.Tag = "Show Configuration"
        PtGridView.ContextMenu.Items.Add(mMenuShowConfiguration)

        ' Later configuration updates reach the grid through LiquidityProvider_OnRouteUpdate,
        ' which rebuilds the rows.
        AddHandler Main.ptApplication.OnLPConfigurationUpdate, AddressOf LiquidityProvider_OnRouteUpdate

        Cursor = Cursors.Default
        Height = 300

    End Sub

    ''' <summary>
    ''' Rebuilding the rows refreshes the translated type and status texts. The Finally block
    ''' restores the cursor even when the rebuild throws, and the base update runs afterwards.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Try
            UpdateCursor(Cursors.WaitCursor)
            InitializeTheRows()
        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormLiquidityProviders.UpdateLanguage")
        Finally
            UpdateCursor(Cursors.Default)
        End Try
        MyBase.UpdateLanguage()

    End Sub

    Private Sub CloseDockWindow()
        ' Acts only when Tag is a FormSettings with an associated dock window. It clears
        ' IsFormCloseCancelled before closing that window, and the log entry is written at Error
        ' level.
        If Tag IsNot Nothing AndAlso TypeOf Tag Is FormSettings AndAlso DirectCast(Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then
            DirectCast(Tag, FormSettings).IsFormCloseCancelled = False
            DirectCast(Tag, FormSettings).AssociatedDockWindow.Close()
            Models.Application.ApplicationModel.logger.WriteToLog(Me.GetType().ToString & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End If
    End Sub

End Class
End Namespace
