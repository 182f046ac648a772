' Shows the open positions and pending close orders of one trading account, or of a trading group,
' in a master-detail grid, and lets the user close, cancel, change or chart them.
' UpdateOpenPositionsGrid chooses the account, moves the Update subscription to Account_OnUpdate,
' clears the grid and calls CreateRows, which rebuilds the rows and publishes the position list in
' mOpenPositions under mAccountLock. Close-type positions are kept apart in m_dsClosePendings and
' come back as detail rows through the MasterRow* grid events, keyed by pos_number. Price ticks
' arrive in OnFormUpdatePriceCore and touch only the price columns of the published list. The
' context menu and double-click set mSelectedPosition, which the menu handlers read.
Imports BridgeTraderInterfaces
Imports ProTrader.Utilities
Imports System.Threading
Imports ProTrader.Main
Imports ProTrader.workspace
Imports ProTrader.Base
Imports ProTrader.Models
Imports ProTrader.Controls
Imports FxBPricesInterfaces
Imports MibeVanPrices.MibeVanPricesLib
Imports ProTrader.Models.Application
Imports EvtaTro.ProTrader.Model.Interfaces

Namespace Forms
Public Class PTFormOpenPositions
    Inherits PTFormAccountsGrid

    ''' <summary>
    ''' Two separate benchmarkers, one timing the named sections of CreateRows and one timing price
    ''' updates; both are logged when the form closes.
    ''' </summary>
    Private m_createRowsBM, m_priceUpdateBM As IBenchmarker

    Private bContextMenuShown As Boolean = False
    ''' <summary>
    ''' Guards mAccount and mOpenPositions, which are read and replaced both from the GUI and from
    ''' account update callbacks.
    ''' </summary>
    Private mAccountLock As New Object
    ''' <summary>
    ''' The account currently shown; while set, its Update event is wired to Account_OnUpdate. It is
    ''' replaced only in UpdateOpenPositionsGrid.
    ''' </summary>
    Private mAccount As IBTAccount
    ''' <summary>
    ''' The position list last merged into the grid. Nothing means no complete load exists for the
    ''' current account yet, so price updates and HasSymbolForUpdate do nothing until CreateRows
    ''' publishes a list.
    ''' </summary>
    Private mOpenPositions As ArrayList = Nothing
    Protected mByDateSelection As ByDateValues
    ''' <summary>
    ''' Set by the context menu and double-click handlers; read by IsSelectedForGroup and all the
    ''' menu actions, so those must run after a row was chosen.
    ''' </summary>
    Private mSelectedPosition As IBTOpenPosition
    ''' <summary>
    ''' When True, rows come from GroupPositions, the account column is hidden, and cancel or close
    ''' actions build one order per group member account.
    ''' </summary>
    Protected mIsGroupOpenPositionsForm As Boolean = False
    Private mShowClientOrderID As Boolean = False
    Private mCanGroupTrade As Boolean
    Private mGroupNumber As Integer
    ''' <summary>
    ''' Starts as the current user's ID; the constructor argument and OnWorkspaceLoad can overwrite
    ''' it before the first load.
    ''' </summary>
    Private mInitialAccountNumber As String = ptUser.currentUser.ID
    ''' <summary>
    ''' Holds at most one table, "closepending", created on the first close-type position with the
    ''' grid's own schema. Its rows are the detail rows shown under the master row that has the same
    ''' pos_number.
    ''' </summary>
    Private m_dsClosePendings As New DataSet
    Private mRadioButtonClickParametersArray As Object() = New Object(1) {}
    Private mComboDateSelectionParametersArray As Object() = New Object(1) {}
    Private mPTGridBeforeSortParametersArray As Object() = New Object(1) {}
    Private _AccountManager As ProTrader.Utilities.PTAccountSelectorManager

    ''' <summary>
    ''' Defaults: not loaded by a workspace, dockable, showing the current user's account.
    ''' </summary>
    Public Sub New()
        Me.New(False, True)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        Me.New(LoadedByWorkspace, dockableWindow, ptUser.currentUser.ID)
    End Sub

    ''' <summary>
    ''' Main constructor; every other constructor ends here.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal accountNumber As String)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Each chart submenu carries its bar duration in Tag, and ShowChartSubMenuItem_Click reads
        ' it back; a new submenu needs a tag here and an entry in that handler's Handles list.
        ShowChartTicksMenuItem.Tag = Models.PriceBarDurationCommandIDs.Ticks
        ShowChartOneMinuteMenuItem.Tag = Models.PriceBarDurationCommandIDs.OneMinute
        ShowChartTwoMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.TwoMinutes
        ShowChartFiveMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.FiveMinutes
        ShowChartFifteenMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.FifteenMinutes
        ShowChartThirtyMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.ThirtyMinutes
        ShowChartSixtyMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.SixtyMinutes
        ShowChartDailyMenuItem.Tag = Models.PriceBarDurationCommandIDs.Daily
        ShowChartExpirysMenuItem.Tag = Models.PriceBarDurationCommandIDs.Expirys

        ' Application settings are read only outside the designer. The flags set here decide which
        ' grid columns exist, so they must be set before CreateGridColumns runs.
        If DesignMode = False Then
            ShowChartMenuItem.Visible = Main.Main.ptApplication.CanViewPremiumCharts

            mShowClientOrderID = Main.Main.ptApplication.ShowClientOrderID
            mCanGroupTrade = Main.Main.ptApplication.CanGroupTrade()

            InitializeAccountSelector(AccountSelector, ToolTip)
            Me._AccountManager = Me.AccountSelector.AccountManager
            mGroupNumber = Main.Main.ptApplication.GroupNumber()
            ' The caller's account number wins over the default; OnLoadCore selects it in the
            ' account selector when it differs from the current user.
            mInitialAccountNumber = accountNumber

            ' Columns are created once, here; a flag that changes later won't add or remove
            ' columns.
            CreateGridColumns()

            m_createRowsBM = Models.Application.ApplicationModel.GetDebugBenchmarker()
            m_priceUpdateBM = Models.Application.ApplicationModel.GetDebugBenchmarker()

        End If
    End Sub

    ''' <summary>
    ''' OnLoadCore loads only when workspaceWindow is Nothing; this method loads the grid when one
    ''' is present, preferring the person the selector already holds over the constructor's account
    ''' number.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        If String.IsNullOrEmpty(AccountManager.SelectedPerson) = False Then
            mInitialAccountNumber = AccountManager.SelectedPerson
        End If

        UpdateOpenPositionsGrid(False)

    End Sub


    Public ReadOnly Property AccountManager As ProTrader.Utilities.PTAccountSelectorManager
        Get
            Return Me._AccountManager
        End Get
    End Property


    ''' <summary>
    ''' True on the group form, or when the selected position has a nonzero group order number and
    ''' the application allows group trading. Or and And evaluate both sides, so mSelectedPosition
    ''' must be set even on the group form.
    ''' </summary>
    Private ReadOnly Property IsSelectedForGroup() As Boolean
        Get
            Return (mIsGroupOpenPositionsForm Or (mSelectedPosition.GroupOrderNumber <> 0 And Main.ptApplication.CanGroupTrade))
        End Get
    End Property


    ''' <summary>
    ''' Lays out label, account selector and update button left to right with 5-pixel gaps. Example:
    ''' label at 10 and 60 wide puts the selector at 75; a selector 100 wide puts the button at 180.
    ''' With the selector hidden the button takes the label's place.
    ''' </summary>
    Protected Sub AdjustControlPositions()
        If Not DesignMode Then
            Dim tempLabel As New Label
            Dim incrementAmount As Integer = 5
            tempLabel.AutoSize = True
            LabelAcc.AutoSize = True
            LabelAcc.Left = incrementAmount * 2
            AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + incrementAmount

            If AccountSelector.Visible = True Then
                ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + incrementAmount
            Else
                ButtonUpdate.Left = LabelAcc.Left
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads every caption and the update button tooltip from the string resources; called on load
    ''' and again from UpdateLanguage.
    ''' </summary>
    Protected Sub SetLanguage()
        If Not DesignMode Then
            LabelAcc.Text = mStrings.GetValue("lbl.account")
            ButtonUpdate.Text = mStrings.GetValue("button.update")
            MenuItemCancel.Text = mStrings.GetValue("menu.open.position.cancel")
            MenuItemChange.Text = mStrings.GetValue("menu.open.position.change")
            MenuItemClose.Text = mStrings.GetValue("menu.open.position.close")
            MenuItemCloseSelected.Text = mStrings.GetValue("menu.open.position.close.cancel.selected.orders")
            ShowChartMenuItem.Text = mStrings.GetValue("menu.show.chart.titlecase")
            ShowChartTicksMenuItem.Text = mStrings.GetValue("menu.show.chart.ticks.titlecase")
            ShowChartOneMinuteMenuItem.Text = mStrings.GetValue("menu.show.chart.one.minute.titlecase")
            ShowChartTwoMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.two.minutes.titlecase")
            ShowChartFiveMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.five.minutes.titlecase")
            ShowChartFifteenMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.fifteen.minutes.titlecase")
            ShowChartThirtyMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.thirty.minutes.titlecase")
            ShowChartSixtyMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.sixty.minutes.titlecase")
            ShowChartDailyMenuItem.Text = mStrings.GetValue("menu.show.chart.daily.titlecase")
            ShowChartExpirysMenuItem.Text = mStrings.GetValue("menu.show.chart.monthly.titlecase")
            ToolTip.SetToolTip(ButtonUpdate, mStrings.GetValue("ttip.button.open.pos.update"))
        End If
    End Sub


    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.open.positions")
        End Get
    End Property


    ''' <summary>
    ''' Load errors go to the debug message box under the load tag.
    ''' </summary>
    Protected Overrides Sub HandleError(ByVal ex As System.Exception)
        mMsgBox.DebugMsg(ex, "PTFormOpenPositions_Load")
    End Sub


    ''' <summary>
    ''' The update button is enabled again before the base class resets the rest of the form.
    ''' </summary>
    Protected Overrides Sub ResetFormUI()
        EnableUpdateButton(ButtonUpdate, True)
        MyBase.ResetFormUI()
    End Sub

    ''' <summary>
    ''' Texts are set first because AdjustControlPositions places controls using the autosized label
    ''' width, which depends on its text. The label is shown only together with the selector.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        SetLanguage()
        AdjustControlPositions()
        LabelAcc.Visible = AccountSelector.Visible
        If LabelAcc.Visible = False Then ButtonUpdate.Left = LabelAcc.Left

        ' Without a workspace window the initial account is selected in the selector and loaded
        ' here; otherwise OnWorkspaceLoad does the load.
        If workspaceWindow Is Nothing Then
            If mInitialAccountNumber <> ptUser.currentUser.ID Then
                AccountManager.SetAccount(mInitialAccountNumber)
            End If
            UpdateOpenPositionsGrid(False)
        End If
        MyBase.OnLoadCore()
    End Sub

    ''' <summary>
    ''' Applies the workspace grid style after the base style update.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PTOpenPositionsGridView.Style = Main.Main.workspace.styles.grid
    End Sub


    ''' <summary>
    ''' Rebuilds the rows once more when the form first appears, under a wait cursor; CreateRows
    ''' returns at once if no account is loaded yet, and errors are only debug-logged.
    ''' </summary>
    Private Sub PTFormOpenPositions_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Try
            Cursor = Cursors.WaitCursor


            CreateRows(False)

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormOpenPositions_Shown")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Defines every grid column. The hidden "pos" column holds the IBTOpenPosition object itself,
    ''' which tooltips, double-click, the context menu and the P/L and cost formats read; "chk" is
    ''' the checkbox used by Close Selected; "pos_number" links master rows to close-pending detail
    ''' rows.
    ''' </summary>
    Protected Sub CreateGridColumns()

        ' Nothing is built in the designer or while the string resources are missing.
        If DesignMode OrElse mStrings Is Nothing Then Return

        PTOpenPositionsGridView.OptionsDetail.ShowDetailTabs = False
        PTOpenPositionsGridView.OptionsView.AutoSynchronizeDetailsLayout = True
        PTOpenPositionsGridView.OptionsFilter.AllowFilterEditor = True
        PTOpenPositionsGridView.LevelIndent = 0

        'Do not distory, hides system 
        PTOpenPositionsGridView.CreateDataColumn("pos", GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1)
        PTOpenPositionsGridView.CreateDataColumn("chk", GetType(System.Boolean), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Checkbox, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, 0)
        PTOpenPositionsGridView.CreateDataColumn("pos_number", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1)
        PTOpenPositionsGridView.CreateDataColumn("strike_precision", GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1)

        PTOpenPositionsGridView.CreateDataColumn("col.order.number", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0)
        ' The client order ID column exists only when the application setting enables it.
        If mShowClientOrderID = True Then
            PTOpenPositionsGridView.CreateDataColumn("col.client.order.id", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 29)
        End If
        ' The account column exists in both modes; only its visibility differs.
        If mIsGroupOpenPositionsForm = False Then
            PTOpenPositionsGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 1)
        Else
            PTOpenPositionsGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, 1)
        End If

        'Shorten the date format via the windows control panel Settings for the object "Short date format" ex: dd/MM/yy
        PTOpenPositionsGridView.CreateDataColumn("col.order.date", GetType(Date), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 2, DevExpress.Utils.FormatType.DateTime, Nothing, -1, Nothing, "{0:g}")
        PTOpenPositionsGridView.CreateDataColumn("col.product", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 3)
        PTOpenPositionsGridView.CreateDataColumn("col.buy.or.sell", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 4)
        PTOpenPositionsGridView.CreateDataColumn("col.expiry", GetType(Date), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceFormatString, False, 5, DevExpress.Utils.FormatType.DateTime, Nothing, -1, Nothing, "other.format.option.sheet.date.pattern.hhmm")
        ' Strike values are formatted with the precision stored in the same row's hidden
        ' strike_precision column; the filled and offset prices below are formatted by the row's
        ' product.
        PTOpenPositionsGridView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 6, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "strike_precision")
        PTOpenPositionsGridView.CreateDataColumn("col.type", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 7)
        PTOpenPositionsGridView.CreateDataColumn("col.order.type", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8)
        PTOpenPositionsGridView.CreateDataColumn("col.quantity", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 9)
        PTOpenPositionsGridView.CreateDataColumn("col.filled", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 10, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.product")
        PTOpenPositionsGridView.CreateDataColumn("col.filled.exchange.rate", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 11, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "{0:.########}")

        PTOpenPositionsGridView.CreateDataColumn("col.offset", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 12, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.product")
        PTOpenPositionsGridView.CreateDataColumn("col.offset.exchange.rate", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 13, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "{0:.########}")
        PTOpenPositionsGridView.CreateDataColumn("col.net", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.DecimalFormatFixed, False, 14, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "1")
        ' P/L and cost take their decimal format from the position object held in the hidden "pos"
        ' column.
        PTOpenPositionsGridView.CreateDataColumn("col.unrealised.pl", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.DecimalFormatByIBTPosition, False, 15, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "pos")
        PTOpenPositionsGridView.CreateDataColumn("col.currency", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 20)

        PTOpenPositionsGridView.CreateDataColumn("col.stp.number", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16)
        PTOpenPositionsGridView.CreateDataColumn("col.stp.requested.price", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17)
        PTOpenPositionsGridView.CreateDataColumn("col.lmt.number", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 18)
        PTOpenPositionsGridView.CreateDataColumn("col.lmt.requested.price", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19)

        PTOpenPositionsGridView.CreateDataColumn("col.contract.size", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 21)
        PTOpenPositionsGridView.CreateDataColumn("col.total.qty", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 22)
        PTOpenPositionsGridView.CreateDataColumn("col.cost", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.DecimalFormatByIBTPosition, False, 23, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "pos")

        ' Liquidity provider columns are added only for dealer users.
        If Main.ptApplication.bridgeTrader.IsDealer Then
            PTOpenPositionsGridView.CreateDataColumn("lbl.lp.uppercase", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 24)
            PTOpenPositionsGridView.CreateDataColumn("lbl.lp.filled.titlecase", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 25)
            PTOpenPositionsGridView.CreateDataColumn("lbl.lp.order.id.titlecase", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 26)
        End If


        ' Use similar to avgprice; tied with no particular column; always boxed
        PTOpenPositionsGridView.CreateDataColumn("label.spotatopen.price.titlecase", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 27, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.product")

        ' at the end for backwards compatibility (not less important than the others)
        ' text only depends on col.order.type
        PTOpenPositionsGridView.CreateDataColumn("col.status", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 28)

        ' The layout fills the form, and rows sort by order number ascending by default.
        PTOpenPositionsGridView.CreateLayout(DockStyle.Fill)

        PTOpenPositionsGridView.Columns("col.order.number").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

    End Sub

    ' this should be suitable to be called on the UI thread; no extensive processing is done with accounts
    Private Sub CreateRows(ByVal forceBestFit As Boolean)
        ' Rebuilds the grid from the account in phases: snapshot the positions under the lock,
        ' queue grid rows whose order number vanished, drop stale close-pending rows, build row
        ' data for each live position and upsert each close-pending row, then merge everything in
        ' one MergeData call only if the account is still the same. The Finally block enables the
        ' update button again even on early exits.
        Try

            Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "all")

                ' Static in an instance method, so it lives per form across calls. Once the first
                ' expand-all has run it stays True and later arrivals no longer expand every row.
                Static inGroupedGridAccExpansion As Boolean = False
                Dim newPosAdded = False
                ' No account loaded yet, so there is nothing to show; the Finally still enables
                ' the button.
                If mAccount Is Nothing Then Exit Sub

                Dim openPositions As ArrayList

                Dim openPositionsPropertyUser As String
                Dim gridBulkPriceUpdateData As New List(Of PTGridDEView.bulkMatchUpdateData)

                'Properties are read here so lock has to be used because account can be changed from GUI thread
                SyncLock mAccountLock
                    ' The group form reads the group's positions, the normal form the account's
                    ' own.
                    If mIsGroupOpenPositionsForm Then
                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getgrouppositions")

                            openPositions = mAccount.GroupPositions()
                        End Using
                    Else
                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getopenpositions")

                            openPositions = mAccount.OpenPositions()
                        End Using
                    End If
                    ' A Nothing list leaves the grid untouched.
                    If openPositions Is Nothing Then Exit Sub

                    'If another thread tries to create rows for another account the data would not start coming at all
                    mOpenPositions = Nothing
                    ' Remembers which account the snapshot belongs to; compared again before
                    ' merging.
                    openPositionsPropertyUser = mAccount.AccountNumber

                End SyncLock

                Dim newRows As PTGridTable

                'Determine which rows to keep
                '===================================================================================
                Dim bRowFound As Boolean
                ' Maps each position number in the grid to its master row handle, so close-pending
                ' orders can find their master. expandedMasters collects handles to expand again
                ' after the detail data changes.
                Dim positionNumberToHandle As New Generic.Dictionary(Of Integer, Integer)
                Dim expandedMasters As New HashSet(Of Integer)
                Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkforbadopenorderrows")

                    Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "opgriddatarows")

                        ' An empty filter queries every current grid row.
                        newRows = PTOpenPositionsGridView.DataQueryRows("")
                    End Using

                    For row As Integer = 0 To newRows.Count - 1

                        Dim existingRow = newRows(row)

                        ' Only rows with a positive position number are mapped.
                        If Not IsDBNull(existingRow("pos_number")) Then

                            If CInt(existingRow("pos_number").ToString) > 0 Then
                                positionNumberToHandle(CInt(existingRow("pos_number").ToString)) = PTOpenPositionsGridView.GetRowHandle(row)
                            End If
                        End If
                        bRowFound = False
                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkexistingrows-openorders")

                            ' Linear search, compared as strings, so order number 4711 matches a
                            ' cell holding 4711 of any type. Cost grows with rows times positions:
                            ' 50 of each is up to 2,500 comparisons.
                            For Each openPosition As IBTOpenPosition In openPositions
                                Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkordermatch-openorders")

                                    If openPosition.OrderNumber.ToString = existingRow("col.order.number").ToString Then
                                        bRowFound = True
                                        Exit For
                                    End If
                                End Using
                            Next

                            ' A grid row whose order number is no longer returned is queued as an
                            ' entry carrying only the order number, unlike the key-plus-data
                            ' entries added for live positions below.
                            If bRowFound = False Then
                                Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "markfordeletion-openorders")

                                    Dim NewGridRow As New PTGridRow
                                    NewGridRow("col.order.number") = existingRow("col.order.number")
                                    gridBulkPriceUpdateData.Add(New PTGridDEView.bulkMatchUpdateData(NewGridRow))
                                End Using
                            End If

                        End Using
                    Next
                End Using

                'Determine which ones to remove
                '===================================================================================
                Dim handleToCollapse As New HashSet(Of Integer)
                Dim positionNotReturned As New HashSet(Of Integer)

                ' Close-pending rows whose order number is no longer returned are gathered per
                ' position number before any is removed.
                If m_dsClosePendings.Tables.Count > 0 Then
                    Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkforbadpendingorderrows")
                        Dim pendingOrderToRemove As New Dictionary(Of Integer, List(Of DataRow))
                        For Each row As DataRow In m_dsClosePendings.Tables(0).Rows

                            bRowFound = False

                            Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkexistingrows-pendingorders")

                                For Each openPosition As IBTOpenPosition In openPositions
                                    Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkordermatch-pendingorders")

                                        If row("col.order.number").ToString = openPosition.OrderNumber.ToString Then
                                            bRowFound = True
                                            Exit For
                                        End If
                                    End Using
                                Next

                                If bRowFound = False Then
                                    Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "markfordeletion-pendingorders")

                                        AddToCollection(pendingOrderToRemove, CInt(row("pos_number")), row)
                                    End Using
                                End If
                            End Using

                        Next
                        ' For each affected position its master row, if on the grid, is collapsed
                        ' before its detail rows change and remembered for re-expansion, so the
                        ' detail view is rebuilt from the new data. HashSet.Add returns False for
                        ' repeats, so a master is collapsed only once however many of its orders
                        ' go.
                        For Each pair In pendingOrderToRemove
                            Dim positionNumber = pair.Key
                            Dim positionIndex As Integer
                            If positionNumberToHandle.TryGetValue(positionNumber, positionIndex) Then
                                ' Query handle vs cache key handle never conflict, no problem pushing in the array to collapse
                                If handleToCollapse.Add(positionIndex) Then
                                    If PTOpenPositionsGridView.GetMasterRowExpanded(positionIndex) Then
                                        expandedMasters.Add(positionIndex)
                                        PTOpenPositionsGridView.CollapseMasterRow(positionIndex)
                                    End If

                                End If
                            End If
                            ' Rows are removed only after the loop over the same Rows collection
                            ' has ended, since changing a DataRowCollection while enumerating it
                            ' throws.
                            Dim rowsToBeDeleted = pair.Value
                            For Each closePendingOrderRow In rowsToBeDeleted
                                m_dsClosePendings.Tables(0).Rows.Remove(closePendingOrderRow)
                            Next
                        Next
                    End Using
                End If

                'Merge data with account data
                '===============================================================================
                Try

                    ' Each position is handled in its own Try, so one failing position skips only
                    ' itself.
                    For Each pos As IBTOpenPosition In openPositions

                        Try

                            Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "updateorderrow")

                                ' Closing stops the loop; entries gathered so far still reach the
                                ' merge below.
                                If mClosing Then Exit For

                                'Grid gets opened when one order is added
                                If pos.OrderNumber <> 0 AndAlso Not pos.isClose Then

                                    Dim pk As New PTGridRow
                                    Dim gridRow As New PTGridRow
                                    Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getopenorderrowdata")

                                        gridRow = rowData(pos)
                                    End Using

                                    pk("col.order.number") = pos.OrderNumber
                                    gridBulkPriceUpdateData.Add(New PTGridDEView.bulkMatchUpdateData(pk, gridRow, pk))

                                    ' newPosAdded can be set only until the first expand-all has
                                    ' happened.
                                    If inGroupedGridAccExpansion = False Then
                                        newPosAdded = True
                                    End If


                                ElseIf pos.OrderNumber <> 0 AndAlso pos.isClose Then

                                    ' The table is a clone of the grid schema, so row data keyed
                                    ' by grid column names fits it.
                                    If m_dsClosePendings.Tables.Count = 0 Then
                                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "createclosependingtable")

                                            Dim dt = PTOpenPositionsGridView.DataTableClone
                                            dt.TableName = "closepending"
                                            m_dsClosePendings.Tables.Add(dt)
                                        End Using
                                    End If
                                    ' Pending-row changes are serialized on the rows collection's
                                    ' SyncRoot.
                                    SyncLock m_dsClosePendings.Tables(0).Rows.SyncRoot
                                        Dim positionNumber As Integer = CInt(pos.PositionNumber)

                                        Dim foundPosition As Boolean = False
                                        Dim positionIndex As Integer

                                        ' If the master row is already on the grid it is collapsed
                                        ' once and marked found; otherwise its position number is
                                        ' kept so the master can be expanded after MergeData has
                                        ' created it.
                                        If (positionNumberToHandle.TryGetValue(positionNumber, positionIndex)) Then

                                            If handleToCollapse.Add(positionIndex) Then
                                                If PTOpenPositionsGridView.GetMasterRowExpanded(positionIndex) Then
                                                    expandedMasters.Add(positionIndex)
                                                    PTOpenPositionsGridView.CollapseMasterRow(positionIndex)
                                                End If

                                            End If
                                            foundPosition = True
                                        Else
                                            positionNotReturned.Add(positionNumber)
                                        End If


                                        ' For example, order 4711 gives the filter
                                        ' "[col.order.number] = 4711".
                                        Dim foundRow = m_dsClosePendings.Tables(0).Select(String.Format("[{0}] = {1}", "col.order.number", pos.OrderNumber))

                                        Dim exsistingRow As DataRow

                                        ' A new pending row also marks its known master for
                                        ' re-expansion so the new child appears; an existing row
                                        ' is updated in place.
                                        If foundRow.Length = 0 Then
                                            exsistingRow = m_dsClosePendings.Tables(0).Rows.Add()
                                            exsistingRow("col.order.number") = pos.OrderNumber
                                            If foundPosition Then
                                                expandedMasters.Add(positionIndex)
                                            End If

                                        Else
                                            exsistingRow = foundRow(0)
                                        End If
                                        Dim gridRow As PTGridRow
                                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getclosependingrowdata")

                                            gridRow = rowData(pos)
                                        End Using
                                        ' Copies each cell value of the row data into the DataRow
                                        ' column of the same name.
                                        For Each dc As KeyValuePair(Of String, PTGridCell) In gridRow
                                            Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "updatecoldata")

                                                exsistingRow(dc.Key) = dc.Value.Value
                                            End Using
                                        Next
                                    End SyncLock
                                End If
                            End Using
                        Catch ex As Exception
                            'Do not let non critical error (could be caused by gui being disposed) stop all other positions being added
                            mMsgBox.LogErrorMsg("ptformopenpositions_createrows_position", ex)
                        End Try
                    Next

                    ' Expanding the remembered masters makes the grid ask again for their child
                    ' lists, now built from the updated pending table.
                    For Each pos As Integer In expandedMasters
                        PTOpenPositionsGridView.ExpandMasterRow(pos)
                    Next


                Catch ex As Exception
                    mMsgBox.LogErrorMsg("ptformopenpositions_createrows", ex)
                End Try

                'Update data with the one in the account
                '===============================================================================
                Dim dataUpdated = False

                ' The result is merged only if the account has not changed meanwhile. Example:
                ' snapshot taken for account A, user switches to B, so mAccount is B, the check
                ' fails and mOpenPositions stays Nothing until B's own run.
                SyncLock mAccountLock
                    If mAccount.AccountNumber = openPositionsPropertyUser Then

                        ' Publishing the list here resumes price updates for the new data.
                        mOpenPositions = openPositions
                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "mergedata")

                            ' One call applies deletions, updates and new rows together.
                            PTOpenPositionsGridView.MergeData(gridBulkPriceUpdateData, forceBestFit)
                        End Using
                        dataUpdated = True

                    End If
                End SyncLock


                If dataUpdated Then
                    ' Masters that did not exist before the merge are found by position number
                    ' now. Example: positions 12 and 15 give the filter "pos_number in (12, 15)".
                    If positionNotReturned.Count > 0 Then
                        Dim expandedRowHandles = PTOpenPositionsGridView.DataQueryRowHandles(String.Format("pos_number in ({0})", String.Join(", ", positionNotReturned.Select(Function(p) CStr(p)).ToArray)))
                        For Each pos In expandedRowHandles
                            PTOpenPositionsGridView.ExpandMasterRow(pos)
                        Next
                    End If

                    ' Only the first merge that brings new positions expands every row; the static
                    ' flag blocks later ones.
                    If newPosAdded Then
                        Using ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "expandrows")

                            PTOpenPositionsGridView.ExpandAllRows()
                        End Using
                        inGroupedGridAccExpansion = True
                    End If
                End If


            End Using

        Finally
            EnableUpdateButton(ButtonUpdate, True)
        End Try
    End Sub

    Private Function FormatPendingRequestedPrice(ByVal orderTypeTimeInForceText As String, ByVal reqPrice As Double, ByVal product As String) As String
        Dim ordertype As BridgeTraderOrderType
        Dim timeInForce As BridgeTraderTimeInForce

        PTPosition.GetOrderTypeAndTimeInForceFromString(orderTypeTimeInForceText, ordertype, timeInForce)

        Dim result As String = String.Empty

        Select Case ordertype

            Case BridgeTraderOrderType.Close, BridgeTraderOrderType.Move

            Case Else
                Select Case timeInForce
                    Case BridgeTraderTimeInForce.GoodUntilCancel
                        result = mStrings.GetValue("lbl.order.good.until.cancel")
                    Case BridgeTraderTimeInForce.EndOfDay
                        result = mStrings.GetValue("lbl.order.end.of.day")
                    Case BridgeTraderTimeInForce.GoodToWeek
                        result = mStrings.GetValue("lbl.order.good.to.week")
                End Select

                result = result & mStrings.GetValue("lbl.open.position.limit.prefix") & Format.FormatPrice(reqPrice, product, False)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Builds a partial row holding only the four price-driven columns. A Nothing or pending
    ''' position gives an empty row. Each getter has its own Try, so a failing value becomes DBNull
    ''' in that cell alone and the others are still filled.
    ''' </summary>
    Private Function rowPriceData(ByRef pos As IBTOpenPosition, ByVal bm As IBenchmarker) As PTGridRow

        Dim gridRow As New PTGridRow

        If Not pos Is Nothing AndAlso Not pos.isPending Then

            Using ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos")

                Using ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-offset")
                    Try
                        gridRow("col.offset") = pos.Offset()
                    Catch ex As Exception
                        gridRow("col.offset") = DBNull.Value
                    End Try
                End Using

                Using ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-offsetexchrate")
                    Try
                        gridRow("col.offset.exchange.rate") = pos.OffsetExchangeRate
                    Catch ex As Exception
                        gridRow("col.offset.exchange.rate") = DBNull.Value
                    End Try
                End Using

                Using ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-net")
                    Try
                        gridRow("col.net") = pos.Net

                    Catch ex As Exception
                        gridRow("col.net") = DBNull.Value
                    End Try
                End Using

                Using ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-pnl")
                    Try
                        gridRow("col.unrealised.pl") = pos.PnL
                    Catch ex As Exception
                        gridRow("col.unrealised.pl") = DBNull.Value
                    End Try
                End Using


            End Using

        End If

        Return gridRow

    End Function

    ''' <summary>
    ''' Runs on the account's Update event. Events are ignored once the form has no handle, is
    ''' disposed or is closing. Example: reload reason "x" logs
    ''' "PTFormOpenPositions_Account_OnUpdate(x)".
    ''' </summary>
    Private Overloads Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)

        If Not IsHandleCreated OrElse IsDisposed OrElse mClosing Then Exit Sub

        ApplicationModel.Logger.WriteToLog(String.Format("PTFormOpenPositions_Account_OnUpdate{0}", If(Not String.IsNullOrEmpty(e.ReloadReason), String.Format("({0})", e.ReloadReason), "")))

        Try
            ' An exception carried by the event is logged, not thrown.
            If e.Exception Is Nothing Then
                ' The group form stops refreshing while group trading is not allowed.
                If mIsGroupOpenPositionsForm AndAlso Not Main.ptApplication.CanGroupTrade Then Exit Sub

                SyncLock mAccountLock
                    ' Updates from any account other than the one shown are ignored.
                    If mAccount.AccountNumber <> e.Account.AccountNumber Then Exit Sub
                End SyncLock
                CreateRows(False)
            Else
                mMsgBox.LogErrorMsg("Inbound PTFormOpenPositions.Account_OnUpdate Exception", e.Exception)
            End If

        Catch ex As Exception
            mMsgBox.LogErrorMsg("PTFormOpenPositions.Account_OnUpdate", ex)
        End Try
    End Sub

    ''' <summary>
    ''' True when any position in the last published list has this symbol's long name as its
    ''' product; False before the first merge, after an account change and for an empty list.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
        SyncLock mAccountLock
            If mOpenPositions IsNot Nothing Then
                For Each mPos As IBTPosition In mOpenPositions
                    If mPos.Product = Symbol.SymbolLongName Then
                        Return True
                    End If
                Next
            End If
        End SyncLock
        Return False
    End Function

    ''' <summary>
    ''' Price ticks are skipped while the form is hidden or has no account or published positions.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
        If IsHandleCreated AndAlso IsDisposed = False Then
            If Me.Visible = False Then Exit Sub


            Try

                If mAccount Is Nothing Then Exit Sub


                Using ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "all")
                    Dim newOpenPositions As ArrayList

                    SyncLock mAccountLock
                        If mOpenPositions Is Nothing OrElse mOpenPositions.Count = 0 Then Exit Sub

                        'mOpenPositions is just a reference to an ArrayList of objects
                        'so complete clone will be made for manipulation
                        Using ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "posclone")
                            ' The loop below runs on its own list outside the lock, so CreateRows
                            ' replacing mOpenPositions meanwhile does not disturb it.
                            newOpenPositions = CType(mOpenPositions.Clone(), ArrayList)
                        End Using
                    End SyncLock
                    Dim gridBulkPriceUpdateData = New List(Of PTGridDEView.bulkMatchUpdateData)


                    For Each mPos As IBTOpenPosition In newOpenPositions
                        Try
                            Using ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "searchforposupdates")

                                ' Only live positions of the ticked symbol are refreshed;
                                ' close-type positions exist only as detail rows.
                                If (Not mPos.isClose AndAlso mPos.Product = companyPrice.Symbol.SymbolLongName) Then
                                    Using ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "rowupdatedata")

                                        Dim pk As New PTGridRow
                                        pk("col.order.number") = mPos.OrderNumber

                                        Dim pricedata As PTGridRow
                                        Using ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "getpricedata")

                                            pricedata = rowPriceData(mPos, m_priceUpdateBM)
                                        End Using
                                        gridBulkPriceUpdateData.Add(New PTGridDEView.bulkMatchUpdateData(pk, pricedata, False))
                                    End Using
                                End If
                            End Using
                        Catch ex As Exception
                            mMsgBox.LogErrorMsg("openposition_priceupdate_foreach", ex)
                        End Try
                    Next

                    Using ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "mergedata")

                        ' All price entries of this tick are merged at once, without best fit.
                        PTOpenPositionsGridView.MergeData(gridBulkPriceUpdateData, False)
                    End Using
                End Using

            Catch ex As Exception
                mMsgBox.LogErrorMsg("openposition_priceupdate", ex)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' A manual update also forces best-fit column widths.
    ''' </summary>
    Protected Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateOpenPositionsGrid(True)
    End Sub

    ''' <summary>
    ''' Decides which account to show. An invalid selector entry aborts; a changed selection or the
    ''' first load switches accounts and rebuilds the rows; the same account only gets reloaded. The
    ''' Finally enables the button and restores the cursor on every path.
    ''' </summary>
    Private Sub UpdateOpenPositionsGrid(ByVal forceBestFit As Boolean)

        ButtonUpdate.Enabled = False
        Dim newAccount As IBTAccount = Nothing

        Try
            Cursor = Cursors.WaitCursor
            EnableUpdateButton(ButtonUpdate, False)

            'Account property is read here so lock has to be used because account can be changed from GUI thread
            SyncLock mAccountLock
                ' if free account should be used as load account

                If AccountSelector.Visible Then
                    ' On the first load mAccount is Nothing, so the selector's person is not used
                    ' here and the initial account below applies instead.
                    If Not AccountSelector.Validateperson(False) Then Exit Sub
                    ' cange in user selection
                    If mAccount IsNot Nothing AndAlso mAccount.AccountNumber <> AccountManager.SelectedPerson Then
                        newAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(AccountManager.SelectedPerson)
                    End If
                End If

                ' initial load
                If mAccount Is Nothing Then
                    newAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(mInitialAccountNumber)
                End If

                If newAccount IsNot Nothing Then
                    ' if not create rows for the prev account the grid would not start coming for the newly selected account
                    mOpenPositions = Nothing
                    ' The old account's updates are unhooked before switching so they stop
                    ' reaching this form.
                    If mAccount IsNot Nothing Then
                        RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                    End If

                    mAccount = newAccount
                    AddHandler mAccount.Update, AddressOf Account_OnUpdate
                End If
            End SyncLock

            If mAccount IsNot Nothing Then

                If newAccount IsNot Nothing Then
                    'accounts has changed or first load
                    PTOpenPositionsGridView.DataClear(False)
                    CreateRows(forceBestFit)
                Else
                    ' it will make the account appear ready with old data
                    mAccount.Reload()
                End If

            End If

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            EnableUpdateButton(ButtonUpdate, True)
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A cancelled close does nothing. Otherwise the update handler is removed and the selector
    ''' disposed; benchmark stats and the clean-up entry are logged even if that fails.
    ''' </summary>
    Protected Sub PTFormOpenPositions_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing

        If e.Cancel Then Exit Sub

        Try
            If mAccount IsNot Nothing Then
                RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
            End If

            AccountSelector.Dispose()

        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        Finally
            Models.Application.ApplicationModel.LogBenchmarkerStats("PTFormOpenPositions.CreateRows", m_createRowsBM)
            Models.Application.ApplicationModel.LogBenchmarkerStats("PTFormOpenPositions price update", m_priceUpdateBM)

            Models.Application.ApplicationModel.Logger.WriteToLog("PTFormOpenPositions_FormClosing_CleanUpDone")
        End Try
    End Sub

    ''' <summary>
    ''' Double-click needs option or cash trading rights. A pending order starts the cancel flow; an
    ''' open position opens the close ticket.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_DoubleClickRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.rowCellClickArgs) Handles PTOpenPositionsGridView.DoubleClickRowCell
        'Check to see if the user is an options trader or a cash trader
        If (ptUser.currentUser.AllowOptionTrading = False) And (ptUser.currentUser.AllowCashTrading = False) Then Exit Sub

        Dim dr As DataRow = e.Row

        If dr Is Nothing OrElse dr("pos") Is Nothing Then Exit Sub

        'Retrieve the selected position by Row based on the selected Column
        mSelectedPosition = CType(dr("pos"), IBTOpenPosition)

        ' if pending
        If mSelectedPosition.isPending Then
            MenuItemCancel_Click(MenuItemCancel, Nothing)
        Else ' else is an open position
            MenuItemClose_Click(MenuItemClose, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Texts are reloaded first, then the rows are rebuilt with best fit so widths suit the new
    ''' language.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        CreateRows(True)
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Shows the results form for the given orders, centred and owned by this form; nothing is
    ''' shown if the form has no results grid.
    ''' </summary>
    Private Sub openOrderResultsForm(ByRef orders As IOrders, ByVal orderMethod As Base.PTOrder.orderMethods)
        Dim tempForm As New PTFormOrderResult(False, False, orders, False, orderMethod, Nothing)

        If tempForm Is Nothing OrElse tempForm.PTOrderResultGrid Is Nothing Then
            Exit Sub
        End If

        tempForm.StartPosition = FormStartPosition.CenterScreen
        tempForm.Owner = Me
        tempForm.Show()
    End Sub

    ''' <summary>
    ''' On the group form each member account's position sharing the selected group order number is
    ''' looked up; a pending one gets a cancel, an open one a close, so a group cancel can also
    ''' close members. Otherwise one cancel for the selected order is sent.
    ''' </summary>
    Private Sub MenuItemCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemCancel.Click

        Dim orders As BridgeTraderInterfaces.IOrders
        Dim order As BridgeTraderInterfaces.IOrder
        Dim cancelRequest As BridgeTraderInterfaces.IOrderCancel
        Dim balances As New ArrayList
        Dim openPosition As BridgeTraderInterfaces.IBTOpenPosition
        If mIsGroupOpenPositionsForm Then
            orders = New COrdersGroupClose
            Dim cancelRequestList As New ArrayList
            balances = mAccount.Balances
            If balances IsNot Nothing AndAlso balances.Count > 0 Then
                For Each balancePosition As IBTAccountBalanceInfo In balances

                    openPosition = mAccount.OpenPositionByGroupOrderNumber(mSelectedPosition.GroupOrderNumber, balancePosition.AccountNumber)
                    CType(orders, BridgeTraderInterfaces.IOrdersGroupClose).GroupNumber = mGroupNumber.ToString
                    If openPosition IsNot Nothing Then
                        If openPosition.isPending Then
                            order = createCancelOrder(openPosition)
                        Else
                            order = createCloseOrder(openPosition)

                        End If

                        orders.Add(order)
                    End If

                Next
            Else
                ApplicationModel.Logger.WriteToLog("Group account balances is null or empty")
                Exit Sub
            End If
        Else
            orders = New COrdersClose
            cancelRequest = ApplicationModel.OrderBuilderInstance.GetCancelOrder(CInt(mSelectedPosition.OrderNumber))
            orders.Add(cancelRequest)
        End If

        openOrderResultsForm(orders, Base.PTOrder.orderMethods.openpos_grid)
    End Sub

    ''' <summary>
    ''' Opens the change ticket for the selected position; errors are shown to the user.
    ''' </summary>
    Private Sub MenuItemChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemChange.Click
        Try
            ChangeOrClose(Models.PTOrderOperationType.BeginChangeOrder)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the close ticket for the selected position; errors are shown to the user.
    ''' </summary>
    Private Sub MenuItemClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemClose.Click
        Try
            ChangeOrClose(Models.PTOrderOperationType.BeginClosePosition)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Group selections open the group ticket, all others the single order ticket, initialized from
    ''' the selected position's product, put or call flag and expiry as text.
    ''' </summary>
    Private Sub ChangeOrClose(ByVal operationType As Models.PTOrderOperationType)
        Dim ptform As Base.IOrderForm

        If IsSelectedForGroup Then
            ptform = New PTFormGroupOrder(False, False)
        Else
            ptform = New PTFormOrderTicketView(False, False)
        End If

        Dim sym As String = ApplicationModel.SymbolShortName(mSelectedPosition.Product)

        Dim optionType As MibeVanPricesInterfaces.fxbOptionType
        If mSelectedPosition.isPut Then
            optionType = fxbOptionType.Put
        Else
            optionType = fxbOptionType.Call_
        End If

        ptform.InitializeForm(operationType, sym, 0, mSelectedPosition, optionType, 0, Conversion.DateTimeToStr(mSelectedPosition.ExpirationDate))
        CType(ptform, PTForm).ShowNonModalOnTop()

    End Sub

    ''' <summary>
    ''' Collects checked rows from every view of the grid, detail views included, and builds one
    ''' order per position, or per member account on the group form. Example: 2 checked rows and 3
    ''' members give up to 6 orders. No orders at all only writes a debug message.
    ''' </summary>
    Private Sub MenuItemCloseSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCloseSelected.Click
        Dim orders As BridgeTraderInterfaces.IOrders
        orders = New COrdersClose

        Dim selectedPositions As New List(Of IBTOpenPosition)
        For Each obj As Object In PTOpenPositionsGrid.ViewCollection
            Dim Grid As PTGridDEBandedGridViewBase = CType(obj, PTGridDEBandedGridViewBase)
            Dim tbl As PTGridTable = Grid.DataQueryRows("[chk]")
            For Each Row As PTGridRow In tbl
                ' Here rows are PTGridRow, so the "pos" cell must be unwrapped to reach the
                ' position.
                selectedPositions.Add(DirectCast(DirectCast(Row("pos"), PTGridCell).Value, IBTOpenPosition))
            Next
        Next
        For Each selectedPos In selectedPositions
            Dim order As IOrder
            If mIsGroupOpenPositionsForm Then
                Dim balances As New ArrayList
                balances = mAccount.Balances
                If balances IsNot Nothing AndAlso balances.Count > 0 Then
                    For Each balancePosition As IBTAccountBalanceInfo In balances
                        Dim openPosition = mAccount.OpenPositionByGroupOrderNumber(selectedPos.GroupOrderNumber, balancePosition.AccountNumber)
                        If openPosition IsNot Nothing Then
                            If openPosition.isPending Then
                                order = createCancelOrder(openPosition)
                            Else
                                order = createCloseOrder(openPosition)

                            End If
                            orders.Add(order)
                        End If
                    Next
                Else
                    ApplicationModel.Logger.WriteToLog("Group account balances is null or empty")
                    ' Empty balances leave the method, discarding orders already built for earlier
                    ' selections.
                    Exit Sub
                End If
            Else
                If selectedPos.isPending Then
                    order = createCancelOrder(selectedPos)
                Else
                    order = createCloseOrder(selectedPos)
                End If
                orders.Add(order)
            End If

        Next
        If orders.Count > 0 Then
            openOrderResultsForm(orders, Base.PTOrder.orderMethods.openpos_grid)
        Else
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(Nothing, "Error: The selected position(s) have already been closed or canceled.")
        End If
    End Sub

    ''' <summary>
    ''' Cancel request by the position's order number.
    ''' </summary>
    Private Shared Function createCancelOrder(ByRef openPosition As IBTOpenPosition) As BridgeTraderInterfaces.IOrderCancel
        Return ApplicationModel.OrderBuilderInstance.GetCancelOrder(CType(openPosition.OrderNumber, Integer))
    End Function

    ''' <summary>
    ''' Close request for the position's full quantity at its current offset.
    ''' </summary>
    Private Shared Function createCloseOrder(ByRef OpenPosition As IBTOpenPosition) As BridgeTraderInterfaces.IOrderClose
        Return ApplicationModel.OrderBuilderInstance.GetCloseOrder(CType(OpenPosition.Quantity, Integer), CType(OpenPosition.OrderNumber, Integer), OpenPosition.Offset)
    End Function

    Private Sub CloseDockWindow()
        If Tag IsNot Nothing AndAlso TypeOf (Tag) Is FormSettings AndAlso Not CType(Tag, FormSettings).AssociatedDockWindow Is Nothing Then
            CType(Tag, FormSettings).IsFormCloseCancelled = False
            CType(Tag, FormSettings).AssociatedDockWindow.Close()
            ApplicationModel.Logger.WriteToLog(Me.GetType.ToString & ".CloseDockWindow")
        End If
    End Sub

    ''' <summary>
    ''' Shared by every chart submenu; the bar duration comes from the item's Tag set in the
    ''' constructor, the product from the selected position.
    ''' </summary>
    Private Sub ShowChartSubMenuItem_Click(sender As Object, e As EventArgs) Handles ShowChartOneMinuteMenuItem.Click, ShowChartTwoMinutesMenuItem.Click, ShowChartTicksMenuItem.Click, ShowChartFiveMinutesMenuItem.Click, ShowChartFifteenMinutesMenuItem.Click, ShowChartThirtyMinutesMenuItem.Click, ShowChartDailyMenuItem.Click, ShowChartExpirysMenuItem.Click, ShowChartSixtyMinutesMenuItem.Click
        Dim productShort As String = ApplicationModel.SymbolShortName(mSelectedPosition.Product)
        Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If menuItem IsNot Nothing AndAlso menuItem.Tag IsNot Nothing AndAlso TypeOf menuItem.Tag Is PriceBarDurationCommandIDs Then
            Dim priceBarDuration As PriceBarDurationCommandIDs = CType(menuItem.Tag, PriceBarDurationCommandIDs)
            PTChartManager.LaunchChart(productShort, priceBarDuration)
        End If
    End Sub

    ''' <summary>
    ''' The tooltip is cleared first, so rows without data show none; TryCast gives Nothing when the
    ''' cell holds no position.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_HoverRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PTOpenPositionsGridView.HoverRowCell
        e.tooltipText = String.Empty
        Dim dr As DataRow = CType(sender, PTGridDEBandedGridViewBase).GetDataRow(e.rowHandle)

        If dr IsNot Nothing Then
            Dim pos As IBTPosition = TryCast(dr("pos"), IBTPosition)
            e.tooltipText = Format.FormatToolTip(pos)
        End If
    End Sub

    ' cache check is allowed but cache mgmt is not, because call can occur anytime
    Private Sub PTOpenPositionsGridView_MasterRowEmpty(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowEmptyEventArgs) Handles PTOpenPositionsGridView.MasterRowEmpty
        ' Main-view rows have children only when the pending table holds rows with the same
        ' position number; detail views never do. Example filter: "pos_number = 12".
        Try
            e.IsEmpty = True

            ' pending order only
            If Not CType(sender, PTGridDEBandedGridViewBase).IsDetailView And m_dsClosePendings.Tables.Count > 0 Then

                Dim dr As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)

                If dr IsNot Nothing AndAlso Not Object.Equals(dr("pos_number"), System.DBNull.Value) Then
                    If (m_dsClosePendings.Tables(0).Select("pos_number = " & CInt(dr("pos_number"))).Count > 0) Then
                        e.IsEmpty = False
                    End If
                End If

            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("masterrowempty", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the grid a fresh copy of the pending rows for this master each time it is asked; later
    ''' pending changes appear only after the master is collapsed and expanded, which CreateRows
    ''' does.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetChildList(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowGetChildListEventArgs) Handles PTOpenPositionsGridView.MasterRowGetChildList
        Try
            Dim v As PTGridDEBandedGridViewBase = CType(sender, PTGridDEBandedGridViewBase)

            ' pending order only
            If Not v.IsDetailView And e.RowHandle <> Int32.MinValue Then

                Dim dr As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)

                Dim cpc As EnumerableRowCollection(Of DataRow) = From order As DataRow In m_dsClosePendings.Tables(0) Where order.Field(Of Integer)("pos_number") = CInt(dr("pos_number")) Select order

                Dim dt As DataTable = PTOpenPositionsGridView.DataTableClone

                DataTableExtensions.CopyToDataTable(cpc, dt, LoadOption.PreserveChanges)

                Dim dv As New DataView(dt)

                e.ChildList = dv
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("getchildlist", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Child views copy the main view's settings, then hide headers, bands, group panel and tabs
    ''' and drop the indent and horizontal scroll, so pending rows line up under the master's
    ''' columns.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetLevelDefaultView(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowGetLevelDefaultViewEventArgs) Handles PTOpenPositionsGridView.MasterRowGetLevelDefaultView
        Try
            Dim ChildrenView As PTGridDEView

            ChildrenView = New PTGridDEView(PTOpenPositionsGrid, False)
            ChildrenView.Assign(PTOpenPositionsGrid.MainView, True)
            ChildrenView.Name &= ".child"
            ChildrenView.OptionsView.ShowGroupPanel = False
            ChildrenView.OptionsView.ShowColumnHeaders = False
            ChildrenView.OptionsDetail.ShowDetailTabs = False

            ChildrenView.OptionsView.ShowBands = False
            ChildrenView.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
            ChildrenView.LevelIndent = 0

            e.DefaultView = ChildrenView
        Catch ex As Exception
            mMsgBox.LogErrorMsg("defaultview", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults to 1; for main-view rows it becomes the number of matching pending rows, and 0
    ''' after an error.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetRelationCount(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowGetRelationCountEventArgs) Handles PTOpenPositionsGridView.MasterRowGetRelationCount
        Try
            e.RelationCount = 1

            ' pending order only
            If Not CType(sender, PTGridDEBandedGridViewBase).IsDetailView AndAlso m_dsClosePendings.Tables.Count > 0 Then
                Dim dr As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)

                If dr IsNot Nothing AndAlso Not Object.Equals(dr("pos_number"), System.DBNull.Value) Then

                    e.RelationCount = m_dsClosePendings.Tables(0).Select("pos_number = " & CInt(dr("pos_number"))).Count

                End If
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("relationcount", ex)
            e.RelationCount = 0
        End Try
    End Sub

    ''' <summary>
    ''' Rows with data use the main view's name as relation name, other rows an empty one; nothing
    ''' is set before the pending table exists.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetRelationName(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowGetRelationNameEventArgs) Handles PTOpenPositionsGridView.MasterRowGetRelationName
        Try
            If m_dsClosePendings.Tables.Count > 0 Then

                Dim dr As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)

                If dr IsNot Nothing Then
                    e.RelationName = PTOpenPositionsGridView.Name
                Else
                    e.RelationName = ""
                End If
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("relationname", ex)
        End Try
    End Sub

#Region "Menu"

    ''' <summary>
    ''' Rebuilds the context menu on every opening. Close Selected and a separator come first if any
    ''' view has a checked row; then a disabled title with the order number; pending orders get
    ''' Change and Cancel, open positions Close. Trading rights are needed for all of these; the
    ''' chart entry appears for any data row.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_ShowRowCellMenu(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PTOpenPositionsGridView.ShowRowCellMenu
        Dim grid As PTGridDEBandedGridViewBase = CType(sender, PTGridDEBandedGridViewBase)

        Dim mi As System.Windows.Forms.ToolStripItemCollection = grid.ContextMenu.Items
        mi.Clear()
        Dim dr As DataRow = grid.GetDataRow(e.HitInfo.RowHandle)

        If dr IsNot Nothing Then
            mSelectedPosition = CType(dr("pos"), IBTOpenPosition)
            If ptUser.currentUser.AllowCashTrading Or ptUser.currentUser.AllowOptionTrading Then


                For Each grd As PTGridDEBandedGridViewBase In PTOpenPositionsGrid.ViewCollection
                    ' Take(1) stops at the first checked row instead of counting all of them.
                    If grd.DataQueryRows("[chk]").Take(1).Count > 0 Then
                        mi.Add(MenuItemCloseSelected)
                        mi.Add("-")
                        Exit For
                    End If
                Next

                ' Get the grid data row from the selected row
                mSelectedPosition = CType(dr("pos"), IBTOpenPosition)

                ' Create a normal menu item to display the order number and make it look like a tille
                Dim newMenuItem As New System.Windows.Forms.ToolStripMenuItem
                newMenuItem.Text = mStrings.GetValue("lbl.order.number") & " " & mSelectedPosition.OrderNumber
                newMenuItem.Enabled = False
                newMenuItem.Tag = "title"
                mi.Add(newMenuItem)

                ' Change and Close appear only for group selections or when the multi-leg ticket
                ' is off; Cancel is always offered for pending orders.
                Dim isGroupOrder As Boolean = IsSelectedForGroup OrElse Not Main.ptApplication.UseMultiLegTicket

                If mSelectedPosition.isPending Then
                    If isGroupOrder Then mi.Add(MenuItemChange)
                    mi.Add(MenuItemCancel)
                Else
                    If isGroupOrder Then mi.Add(MenuItemClose)
                End If

            End If
            mi.Add(ShowChartMenuItem)
        End If
    End Sub


#End Region

    Protected Enum ByDateValues As Integer
        all = 0
        on_ = 1
        after = 2
        before = 3
    End Enum

End Class
End Namespace
