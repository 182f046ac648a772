' Shows the balances of one trading account in a grid that is kept up to date from account events,
' price ticks and the Update button. There are two modes: a grid view with one row per balance and
' footer totals in the base currency, and a vertical form view that lists one balance field by
' field. A full reload asks the account for its balances, while a price tick reuses the last
' stored list and rebuilds only the rows that hold the ticked symbol. Ticks are throttled to one
' pass every ten seconds by a one-shot timer. Shared state such as the account, the view flag and
' the stored balances is read and written under one lock, and a pass is applied only if the
' account and view mode are still the same as when it started.
Imports System.Xml.Serialization
Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.Controls
Imports ProTrader.Controls.PTGridDEView
Imports EvtaTro.ProTrader.Model.Interfaces.LoggerConstants
Imports System.Timers
Imports MibeVanPrices.MibeVanPricesRemote
Imports ProTrader.Utilities
Imports MibeVanPrices.MibeVanPricesLib
Imports ProTrader.workspace
Imports ProTrader.Main
Imports ProTrader.Base
Imports Telerik.WinControls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace Forms
Public Class PTFormAccounts
    Inherits PTFormAccountsGrid

    ''' <summary>
    ''' Benchmarker that times each named section of UpdateRows; its stats are logged when the form
    ''' closes.
    ''' </summary>
    Private m_updateRowsBM As EvtaTro.ProTrader.Model.Interfaces.IBenchmarker


    ''' <summary>
    ''' Default constructor: the form is not loaded by a workspace and is dockable.
    ''' </summary>
    Public Sub New()
        MyClass.New(False, True)
    End Sub


    ''' <summary>
    ''' Order matters here. Columns are built before UpdateLanguage runs, and mAccount is still
    ''' Nothing at that point, so the UpdateRows call inside UpdateLanguage returns at once. The
    ''' account is bound last, which is what later reloads depend on.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)


        'Required for Windows Form Designer support
        InitializeComponent()
        ' The grid stays hidden until a full reload is run with setGridVisible True, for example
        ' from Shown or Account_OnUpdate, so half-built columns are not shown.
        PTAccountGrid.Visible = False

        ' One-shot timer with AutoReset False. It starts disabled and is only armed by the
        ' throttle in UpdateRows; 10 seconds gives 10000 ms.
        m_ProductUpdateTimer = New System.Timers.Timer
        m_ProductUpdateTimer.AutoReset = False
        m_ProductUpdateTimer.Enabled = False
        m_ProductUpdateTimer.Interval = THROTTLE_UPDATES_SEC * 1000

        ' Benchmarker used by every timed section in UpdateRows.
        m_updateRowsBM = Models.Application.ApplicationModel.GetDebugBenchmarker
        ' Builds the columns without loading rows, because no account is bound yet.
        Me.CreateGridColumns(False)
        Me.UpdateLanguage()
        ' Sets up the account selector and mAccountManager, which UpdateAccountGrid reads later.
        Me.DoOnCreate()

        ' Binds the current user's account and listens for its Update event, which drives full
        ' reloads through Account_OnUpdate.
        Me.mAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        AddHandler Me.mAccount.Update, AddressOf Account_OnUpdate
    End Sub

    ''' <summary>
    ''' Called once the workspace has loaded the form, so the first full load of the grid happens
    ''' here and not in the constructor.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        'Call self-update once to ensure it refreshes properly
        'moved here because no need to update until the workspace explicitly loads it (otherwise will load many times sized from unnecessary xml)
        UpdateAccountGrid(False)
    End Sub

#Region "Members"

    ''' <summary>
    ''' Declared WithEvents so that m_t_Elapsed runs when the throttle delay ends. With no
    ''' synchronizing object set, that handler runs on a timer thread, not the UI thread.
    ''' </summary>
    Private WithEvents m_ProductUpdateTimer As System.Timers.Timer
    Private mAccountManager As PTAccountSelectorManager
    ''' <summary>
    ''' Guards mAccount, mFormView and mBalances, which are read from UI, timer and event threads.
    ''' </summary>
    Private mLock As Object = New Object
    Private mAccount As BridgeTraderInterfaces.IBTAccount
    ''' <summary>
    ''' The balance list from the last committed update. Nothing means no list is valid yet, because
    ''' a full reload, an account switch or a view change has started; price-tick passes and
    ''' HasSymbolForUpdate then find nothing to work on.
    ''' </summary>
    Private mBalances As New ArrayList
    ''' <summary>
    ''' Account number under the last right-clicked row; MenuItemOpenPositions_Click reads it.
    ''' </summary>
    Private mSelectedAccount As String = Nothing
    Private Const THROTTLE_UPDATES_SEC As Integer = 10

    ''' <summary>
    ''' Symbols that have ticked since the last pass. Each symbol is stored once, and the list is
    ''' drained under its SyncRoot by UpdateRows.
    ''' </summary>
    Private m_updatedProductsSinceUpdate As New List(Of String)
    ''' <summary>
    ''' Starts 100 seconds in the past so that the first price tick is never throttled.
    ''' </summary>
    Private m_lastUpdate As DateTime = DateTime.UtcNow.AddSeconds(-100)

    Public ReadOnly Property AccountManager() As PTAccountSelectorManager
        Get
            Return mAccountManager
        End Get
    End Property

    Private mFormView As Boolean
    ''' <summary>
    ''' True for the vertical one-account layout, False for the per-account grid.
    ''' </summary>
    Public Property formView() As Boolean
        Get
            Return mFormView
        End Get
        Set(ByVal value As Boolean)
            ' Setting the current value again does nothing, so columns are not rebuilt without a
            ' need.
            If value = mFormView Then
                Return
            End If

            ' Dropping the stored balances makes tick passes return early until the full reload
            ' below stores a list that matches the new layout.
            SyncLock mLock
                mBalances = Nothing
            End SyncLock

            ' The flag is set before the columns are rebuilt, because CreateGridColumns reads it
            ' to choose which columns to show.
            mFormView = value
            CreateGridColumns(True)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds every column for the current mode. Then, if updateRows is True, it runs a full
    ''' reload with best-fit columns. It returns at once while mStrings is Nothing.
    ''' </summary>
    Private Sub CreateGridColumns(ByVal updateRows As Boolean)
        If mStrings Is Nothing Then Return
        ' Marshals the whole rebuild onto the grid's UI thread, because formView can be set from a
        ' timer or event thread through UpdateRows.
        If PTAccountGrid.InvokeRequired Then
            PTAccountGrid.Invoke(New dlgCreateGridColumns(AddressOf CreateGridColumns), New Object() {updateRows})
            Return
        End If

        If Me.formView Then
            Me.SavedGridView = New PTXmlGrid
            Me.PTAccountGridView.Save(SavedGridView)
        End If

        Me.PTAccountGridView.RemoveAllDataColumns()
        PTAccountGridView.OptionsFilter.AllowFilterEditor = True

        ' The two mode column sets are swapped. The form view shows only header and data, and the
        ' grid view shows only the per-account value columns.
        Dim columnType1 As ptGridColumnType = ptGridColumnType.Normal
        Dim columnType2 As ptGridColumnType = ptGridColumnType.Normal
        If Me.formView Then
            Me.PTAccountGridView.OptionsView.ShowBands = False
            columnType1 = ptGridColumnType.Normal
            columnType2 = ptGridColumnType.NotShownInGrid
        Else
            Me.PTAccountGridView.OptionsView.ShowBands = True
            columnType1 = ptGridColumnType.NotShownInGrid
            columnType2 = ptGridColumnType.Normal
        End If

        PTAccountGridView.CreateDataColumn(COL_FV_HEADER, GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, columnType1, ptGridFormatType.ResourceDisplayString, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn(COL_FV_FIELDNAME, GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn(COL_FV_DATA, GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType1, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        ' Hidden columns hold each value converted to the base currency, plus the two deficit
        ' flags. The footer sums use the base-currency columns, so accounts in different
        ' currencies add up in a single currency.
        PTAccountGridView.CreateDataColumn("col.balanceBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.required.marginBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.cash.excessBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.current.balanceBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.net.option.valueBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.unrealised.spot.plBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn(COL_INMARGINMAINTENANCE, GetType(Boolean), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn(COL_INMARGINDEFICIT, GetType(Boolean), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        ' The account column counts the rows in its footer, and it is the column that rows are
        ' matched on when merging.
        PTAccountGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Count, "col.account", "{0} " + ProTrader.Strings.PTStrings.TokenizeResource("col.total")), Nothing, Nothing, Nothing)
        ' The footer sums the hidden base-currency column, not the visible value in the account's
        ' own currency, and labels the total with the application's base currency.
        PTAccountGridView.CreateDataColumn("col.balance", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.NonPriceValueStringWithCurrency, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.balanceBaseCur", "{0:###,###,###,###,##0.##} " + Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.net.option.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.NonPriceValueStringWithCurrency, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.option.valueBaseCur", "{0:###,###,###,###,##0.##} " + Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.unrealised.spot.pl", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.NonPriceValueStringWithCurrency, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.unrealised.spot.plBaseCur", "{0:###,###,###,###,##0.##} " + Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.current.balance", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.NonPriceValueStringWithCurrency, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.current.balanceBaseCur", "{0:###,###,###,###,##0.##} " + Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.required.margin", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.NonPriceValueStringWithCurrency, False, 3, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.required.marginBaseCur", "{0:###,###,###,###,###.##} " + Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.cash.excess", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.NonPriceValueStringWithCurrency, False, 5, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.cash.excessBaseCur", "{0:###,###,###,###,###.##} " + Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.currency", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, 6, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountGridView.CreateDataColumn("col.margin.deficit.percent", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, columnType2, ptGridFormatType.Normal, False, 4, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        ' Lays out the grid after all columns exist. In grid view it then sorts by account, and a
        ' saved layout, if there is one, is applied over that sort.
        PTAccountGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
        If Not Me.formView Then
            CType(PTAccountGridView.Columns("col.account"), DevExpress.XtraGrid.Columns.GridColumn).SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            If Not Me.SavedGridView Is Nothing Then Me.PTAccountGridView.Load(SavedGridView)
        End If

        ' Loads the rows right away when called from the formView setter; the constructor passes
        ' False.
        If updateRows Then Me.UpdateRows(True, False, False)
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PTAccountGridView.Style = Main.Main.workspace.styles.grid
    End Sub


    ''' <summary>
    ''' Delegates used to re-invoke these methods on the UI thread.
    ''' </summary>
    Private Delegate Sub dlgCreateGridColumns(ByVal updateRows As Boolean)
    Private Delegate Sub dlgSetFooterUp(ByVal balancesCount As Integer)
    ''' <summary>
    ''' Shows a bold footer with totals only in grid view when more than one balance is listed; one
    ''' row, or the form view, needs no totals.
    ''' </summary>
    Private Sub tmpSetFooterUp(ByVal balancesCount As Integer)
        If PTAccountGrid.InvokeRequired Then
            PTAccountGrid.Invoke(New dlgSetFooterUp(AddressOf tmpSetFooterUp), New Object() {balancesCount})
            Return
        End If

        If Not Me.formView And balancesCount > 1 Then
            Me.PTAccountGridView.OptionsView.ShowFooter = True
            Me.PTAccountGridView.Appearance.FooterPanel.Font = New Drawing.Font(Me.PTAccountGridView.Appearance.FooterPanel.Font, Drawing.FontStyle.Bold)
        Else
            Me.PTAccountGridView.OptionsView.ShowFooter = False
        End If
    End Sub

    ''' <summary>
    ''' Runs when the throttle delay ends and does the deferred tick pass with the symbols collected
    ''' so far.
    ''' </summary>
    Private Sub m_t_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_ProductUpdateTimer.Elapsed
        UpdateRows(False, True, False)
    End Sub

    ''' <summary>
    ''' The shared update pass. With ProductUpdate False it fetches fresh balances and rebuilds
    ''' every row. With ProductUpdate True it reuses the stored list and rebuilds only the accounts
    ''' that hold a ticked symbol. bestFitColumns is passed on to MergeData, and setGridVisible
    ''' reveals the hidden grid at the end.
    ''' </summary>
    Private Sub UpdateRows(ByVal bestFitColumns As Boolean, ByVal ProductUpdate As Boolean, ByVal setGridVisible As Boolean)
        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "all")
            Try
                ' Nothing can be shown until an account is bound, as during the constructor's
                ' UpdateLanguage call.
                If mAccount Is Nothing Then Return

                Dim balances As ArrayList = Nothing
                'am i supposed to get the balances from the private one if the form view?
                Dim tmpAccount As String

                Dim tmpFormView As Boolean

                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "getbalances")
                    SyncLock mLock
                        tmpFormView = mFormView
                        ' A full reload clears mBalances, so tick passes that run while it is
                        ' working return early instead of reading a list that is about to be
                        ' replaced.
                        If Not ProductUpdate Then
                            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "balances-btl")
                                balances = mAccount.Balances()
                            End Using
                            mBalances = Nothing
                        Else
                            ' A tick that comes before any full load has been committed has
                            ' nothing to refresh.
                            If mBalances Is Nothing Then
                                Return
                            End If
                            balances = CType(mBalances.Clone, ArrayList)
                        End If

                        If balances Is Nothing Then Return

                        tmpAccount = mAccount.AccountNumber
                    End SyncLock
                End Using

                ' Throttling applies only to ticks with more than one balance. Example: the last
                ' pass was at 0 s and a tick comes at 3 s. The timer is armed and the tick
                ' returns. Ticks at 5 s or 8 s leave the armed timer as it is. At 13 s the timer
                ' pass finds that 13 seconds have gone by and goes ahead.
                If balances.Count > 1 Then
                    If (ProductUpdate) Then
                        Dim timesince = DateTime.UtcNow.Subtract(m_lastUpdate)
                        If (timesince.TotalSeconds < THROTTLE_UPDATES_SEC) Then
                            If (m_ProductUpdateTimer.Enabled = False) Then
                                m_ProductUpdateTimer.Enabled = True
                            End If
                            Return
                        End If
                    End If
                End If

                ' Every pass that goes ahead cancels a pending timer and restamps the time, so a
                ' full reload also resets the ten-second window.
                If (m_ProductUpdateTimer.Enabled = True) Then
                    m_ProductUpdateTimer.Enabled = False
                End If
                m_lastUpdate = DateTime.UtcNow

                'clear out the set of products that have updated
                Dim setOfUpdatedProducts As New List(Of String)
                ' The list is copied and cleared in one locked step, so a symbol added during the
                ' pass is kept for the next one and not lost.
                SyncLock CType(m_updatedProductsSinceUpdate, ICollection).SyncRoot
                    setOfUpdatedProducts = m_updatedProductsSinceUpdate.ToList
                    m_updatedProductsSinceUpdate.Clear()
                End SyncLock

                'for individual price updates, did we ever add the new price to the balances object?
                'assuming no..EG# 15386
                If Not ProductUpdate Then
                    ' A full reload that finds more than one balance while in form view switches
                    ' to grid view. The setter rebuilds the columns and runs its own full reload,
                    ' so this pass stops here.
                    If Me.formView And balances.Count > 1 Then
                        Me.formView = False
                        Return
                    End If
                    ' Footer visibility depends on the balance count, which only a full reload
                    ' changes.
                    tmpSetFooterUp(balances.Count)
                End If

                Dim mergeData As New List(Of bulkMatchUpdateData)

                ' Merging only adds or updates rows. So on a full grid-view reload, each grid row
                ' whose account is no longer among the balances is queued as a match-only entry so
                ' that it is dropped.
                If Not ProductUpdate AndAlso Not Me.formView Then
                    'when getting balances, they *never* remove any existing data
                    'need to delete rows not found
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "deletemissingaccts")
                        Dim acctHash = New HashSet(Of String)
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "getaccounts")
                            For Each b As BridgeTraderInterfaces.IBTAccountBalanceInfo In balances
                                acctHash.Add(b.AccountNumber)
                            Next
                        End Using

                        Dim localValues As PTGridTable
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "copylocalaccounts")
                            localValues = PTAccountGridView.DataQueryRows("")
                        End Using

                        ' Queries every row currently in the grid, using an empty filter.
                        For Each localItem As PTGridRow In localValues
                            Dim acct = localItem("col.account").ToString
                            If Not acctHash.Contains(acct) Then
                                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "add-deletedata")
                                    Dim updateRow = New PTGridRow
                                    updateRow("col.account") = acct
                                    mergeData.Add(New bulkMatchUpdateData(updateRow))
                                End Using
                            End If
                        Next
                    End Using
                End If


                For Each b As BridgeTraderInterfaces.IBTAccountBalanceInfo In balances
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "updateacctrow")
                        'do we really need to update the rows for each product?
                        'don't we already knoW what column it's going to be in?
                        Dim updateAcct = False
                        ' With a tick pass and no collected symbols, no account is updated; only
                        ' the stored list is recommitted.
                        If Not ProductUpdate Then
                            updateAcct = True
                        Else
                            For Each s In setOfUpdatedProducts
                                If b.ContainsProduct(s) Then
                                    updateAcct = True
                                    Exit For
                                End If
                            Next
                        End If
                        If Not updateAcct Then
                            Continue For
                        End If

                        Dim oldRow As PTGridRow
                        Dim newRow As PTGridRow

                        Try
                            Dim account As String = b.AccountNumber
                            Dim accountBaseCur = b.BaseCurrency
                            Dim balance As Double = b.EndBalance
                            Dim initialMargin As Double = b.InitialMargin
                            Dim cashExcess As Double = b.CashExcess

                            ' Liquidity values stay Nothing when they are unavailable or NaN, so
                            ' their cells show no figure.
                            Dim marginPercent As Double? = Nothing
                            Dim optionValue As Double? = Nothing
                            Dim unrealizedSpotPL As Double? = Nothing
                            Dim currentBalance As Double? = Nothing
                            Dim isInMaintenanceDeficit As Boolean? = Nothing
                            Dim isInDeficit As Boolean? = Nothing

                            Try
                                Dim liquidity As BridgeTraderInterfaces.IAccountLiquidityInfo
                                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "getliqinfo")
                                    liquidity = b.GetCurrentLiquidityInfo
                                End Using
                                ' NaN from the liquidity info means "no value", and it is kept as
                                ' Nothing instead of being shown or summed.
                                If Not Double.IsNaN(liquidity.OptionValue) Then
                                    optionValue = liquidity.OptionValue
                                End If
                                If Not Double.IsNaN(liquidity.DayCashPNL) Then
                                    unrealizedSpotPL = liquidity.DayCashPNL
                                End If
                                If Not Double.IsNaN(liquidity.NetLiquidity) Then
                                    currentBalance = liquidity.NetLiquidity
                                    ' The margin figure is either utilization or margin percent,
                                    ' chosen by the workspace style, and rounded to five places.
                                    ' Both the percentage and the deficit flags are only set when
                                    ' net liquidity is known.
                                    If liquidity.MarginPercentApplicable Then
                                        If Main.Main.workspace.styles.marginLevel.showMarginUtilization Then
                                            marginPercent = Round(liquidity.MarginUtilizationPercent, 5)
                                        Else
                                            marginPercent = Round(liquidity.MarginPercent, 5)
                                        End If
                                    End If
                                    isInMaintenanceDeficit = liquidity.InMaintMarginDeficit
                                    isInDeficit = liquidity.InMarginDeficit
                                ElseIf Me.formView Then
                                    ' In form view a missing net liquidity stores NaN, which the
                                    ' draw handler shows as blank. In grid view the value stays
                                    ' Nothing, and the missing deficit flag blanks the cell
                                    ' instead.
                                    marginPercent = Double.NaN
                                End If
                            Catch ex As Exception
                                'get liq info will fail often if instrument moves
                                mMsgBox.LogErrorMsg("ptformaccounts.getliqinfo", ex)
                            End Try

                            ' Form view writes one vertical entry per field, matched by field
                            ' name. newRow is never assigned in this branch, so only these eight
                            ' entries go into the merge.
                            If Me.formView Then
                                mergeData.Add(verticalViewUpdate_hlpr("col.account", account, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.balance", balance, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.net.option.value", optionValue, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.unrealised.spot.pl", unrealizedSpotPL, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.current.balance", currentBalance, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.required.margin", initialMargin, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.cash.excess", cashExcess, accountBaseCur))
                                mergeData.Add(verticalViewUpdate_hlpr("col.margin.deficit.percent", marginPercent, accountBaseCur))
                            Else
                                ' Rate that converts the account's currency to the base currency.
                                ' The pair is built as base/account. Example: base USD with a EUR
                                ' account looks up "USD/EUR", and a balance of 1000 at a rate of
                                ' 0.9 stores 900 in col.balanceBaseCur.
                                Dim exchangerate = 1.0
                                Dim symbol = Main.ptApplication.BaseCurrency
                                If accountBaseCur <> symbol Then
                                    Dim tmpsym = String.Format("{0}/{1}", symbol, accountBaseCur)
                                    exchangerate = Main.ptApplication.GetExchangeRate(tmpsym, symbol, Main.ptApplication.GetServerTime(), False)
                                End If

                                ' oldRow holds the account number to match on, and newRow holds
                                ' the values to write into that row.
                                oldRow = New PTGridRow
                                newRow = New PTGridRow

                                oldRow("col.account") = account
                                newRow("col.balance") = balance
                                ' Multiplying a Nothing nullable keeps Nothing, so missing
                                ' liquidity values stay empty in both the local and the
                                ' base-currency columns.
                                newRow("col.balanceBaseCur") = balance * exchangerate
                                newRow("col.net.option.value") = optionValue
                                newRow("col.net.option.valueBaseCur") = optionValue * exchangerate
                                newRow("col.unrealised.spot.pl") = unrealizedSpotPL
                                newRow("col.unrealised.spot.plBaseCur") = unrealizedSpotPL * exchangerate
                                newRow("col.current.balance") = currentBalance
                                newRow("col.current.balanceBaseCur") = currentBalance * exchangerate
                                newRow("col.required.margin") = initialMargin
                                newRow("col.required.marginBaseCur") = initialMargin * exchangerate
                                newRow("col.cash.excess") = cashExcess
                                newRow("col.cash.excessBaseCur") = cashExcess * exchangerate
                                newRow("col.currency") = accountBaseCur
                                newRow("col.margin.deficit.percent") = marginPercent
                                newRow(COL_INMARGINMAINTENANCE) = isInMaintenanceDeficit
                                newRow(COL_INMARGINDEFICIT) = isInDeficit
                            End If
                        Catch ex As Exception
                            mMsgBox.LogErrorMsg("ptformaccounts.balupdate", ex)
                        End Try
                        ' If the balance failed before newRow was built, nothing is queued for it.
                        If newRow IsNot Nothing Then
                            mergeData.Add(New bulkMatchUpdateData(oldRow, newRow, oldRow))
                        End If
                    End Using
                Next

                Dim diditwork As Boolean = False
                ' The results are applied only if no account switch or view toggle happened during
                ' the pass. Otherwise rows built for the old account or layout would be merged
                ' into the new one.
                SyncLock mLock
                    If mAccount.AccountNumber = tmpAccount AndAlso Me.formView = tmpFormView Then
                        diditwork = True
                        Me.mBalances = balances
                    End If
                End SyncLock

                If diditwork Then
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "mergedata")
                        PTAccountGridView.MergeData(mergeData, bestFitColumns)
                    End Using
                End If
            Catch ex As Exception
                mMsgBox.LogErrorMsg("ptformaccounts.updaterows", ex)
            Finally
                ' The update button is re-enabled on every exit from the pass, including the early
                ' returns and errors; callers that disabled it rely on this.
                EnableUpdateButton(Me.ButtonUpdate, True)
            End Try
        End Using
        ' The grid is only ever made visible here and never hidden, and only when the caller asks
        ' for it.
        If Not Me.PTAccountGrid.Visible Then
            If setGridVisible Then
                Me.PTAccountGrid.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one form-view entry. The row is matched on the hidden field-name column, and the
    ''' header cell gets the field's resource key, which the draw handler turns into localized text.
    ''' </summary>
    Private Function verticalViewUpdate_hlpr(ByVal fieldName As String, ByVal value As Object, ByVal currency As String) As bulkMatchUpdateData
        Dim matchColumn_row As New PTGridRow()
        Dim updateColumn_row As New PTGridRow()

        matchColumn_row.Add(COL_FV_FIELDNAME, fieldName)

        updateColumn_row.Add(COL_FV_HEADER, fieldName)
        updateColumn_row.Add(COL_FV_DATA, value)
        updateColumn_row.Add("col.currency", currency)

        Return New bulkMatchUpdateData(matchColumn_row, updateColumn_row, matchColumn_row)
    End Function


    ''' <summary>
    ''' Custom drawing for each cell. It formats form-view values per field, adds a sign prefix and
    ''' a font style to the form-view labels, and shows the margin percentage as a percent, as blank
    ''' or as "not applicable", coloured by the deficit state.
    ''' </summary>
    Private Sub PTAccountGridView_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PTAccountGridView.CustomDrawCell

        Dim setPercent As Boolean = False
        Dim percentValue As Nullable(Of Double) = Nothing
        Dim inMarginDeficit As Boolean = False
        Dim inMaintenanceDeficit As Boolean = False

        Dim r As System.Data.DataRow = PTAccountGridView.GetDataRow(e.RowHandle)
        Dim column = e.Column.FieldName
        If Me.formView Then
            Dim fieldName As String = Nothing
            ' A missing or DBNull field name leaves fieldName as Nothing, so no field-specific
            ' formatting applies.
            If (r(COL_FV_FIELDNAME) IsNot Nothing AndAlso Not DBNull.Value.Equals(r(COL_FV_FIELDNAME))) Then
                fieldName = CStr(r(COL_FV_FIELDNAME))
            End If

            If column = COL_FV_DATA Then
                If Not fieldName Is Nothing Then
                    Dim objValue = r(COL_FV_DATA)
                    ' The margin-percentage row is drawn by the shared percent logic at the end,
                    ' not by the field formatter.
                    If fieldName = "col.margin.deficit.percent" Then
                        setPercent = True
                        If objValue Is Nothing OrElse DBNull.Value.Equals(objValue) Then
                            'do nothing
                            percentValue = Nothing
                        ElseIf Not (objValue Is Nothing) Then
                            Dim tmpepercentvalue As Double
                            ' If parsing fails, percentValue stays Nothing. The check below then
                            ' treats it as 0, which is not NaN, so the deficit lookup still runs.
                            If Double.TryParse(CStr(objValue), tmpepercentvalue) Then
                                percentValue = tmpepercentvalue
                            End If
                            'start digging
                            If Not Double.IsNaN(percentValue.GetValueOrDefault(0.0)) Then
                                ' The form view has no flag columns, so the deficit state is read
                                ' live from the first stored balance. The form view is only used
                                ' while exactly one balance is listed.
                                SyncLock mLock

                                    If mBalances IsNot Nothing AndAlso mBalances.Count > 0 Then
                                        Dim liq As BridgeTraderInterfaces.IAccountLiquidityInfo = DirectCast(mBalances(0), BridgeTraderInterfaces.IBTAccountBalanceInfo).GetCurrentLiquidityInfo()
                                        inMarginDeficit = liq.InMarginDeficit
                                        inMaintenanceDeficit = liq.InMaintMarginDeficit
                                    End If
                                End SyncLock
                            End If
                        End If
                    Else
                        ' Formats the value as the grid column named by fieldName would, so each
                        ' field gets its own currency and number format.
                        If Not objValue Is Nothing Then
                            e.DisplayText = PTAccountGridView.GetCustomDisplayText(objValue, e.RowHandle, fieldName)
                        End If
                    End If
                End If
            ElseIf column = COL_FV_HEADER Then
                ' The prefixes make the labels read as a sum: balance + option value + unrealised
                ' P/L = current balance.
                Dim prestring As String = ""
                If fieldName = "col.balance" Or fieldName = "col.net.option.value" Or fieldName = "col.unrealised.spot.pl" Then
                    prestring = " + "
                ElseIf fieldName = "col.current.balance" Then
                    prestring = " = "
                End If
                e.DisplayText = prestring & mStrings.GetValue(e.CellValue.ToString)
            End If

            ' The current-balance total is shown in bold, and the margin rows in italics.
            If fieldName = "col.current.balance" Then
                e.Appearance.Font = New Drawing.Font(e.Appearance.Font, Drawing.FontStyle.Bold)
            ElseIf fieldName = "col.required.margin" Or fieldName = "col.cash.excess" Or fieldName = "col.margin.deficit.percent" Then
                e.Appearance.Font = New Drawing.Font(e.Appearance.Font, Drawing.FontStyle.Italic)
            End If

        Else
            ' In grid view the deficit flags come from the hidden status columns of the same row.
            If column = "col.margin.deficit.percent" Then
                setPercent = True
                Dim objValue = r("col.margin.deficit.percent")
                Dim objDeficit = r(COL_INMARGINDEFICIT)
                Dim objMaint = r(COL_INMARGINMAINTENANCE)
                ' A missing deficit flag means the liquidity info was unavailable, and the cell is
                ' drawn blank (NaN). If the flag is present but the percentage is missing, "not
                ' applicable" is shown.
                If objDeficit Is Nothing OrElse IsDBNull(objDeficit) Then
                    percentValue = Double.NaN
                ElseIf objValue Is Nothing OrElse IsDBNull(objValue) Then
                    'do nothing
                    percentValue = Nothing
                ElseIf Not objValue Is Nothing AndAlso Not objDeficit Is Nothing AndAlso Not objMaint Is Nothing Then

                    Dim tmpepercentvalue As Double
                    If Double.TryParse(CStr(objValue), tmpepercentvalue) Then
                        percentValue = tmpepercentvalue
                    End If

                    inMarginDeficit = CBool(objDeficit)
                    inMaintenanceDeficit = CBool(objMaint)

                End If
            End If
        End If

        ' Nothing shows the "not applicable" text, a finite value is shown as a percent, and NaN
        ' shows blank. The colour is still applied in each of these cases.
        If setPercent Then
            If percentValue Is Nothing Then
                e.DisplayText = mStrings.GetValue("lbl.no.applicable")
            ElseIf Not Double.IsNaN(percentValue.Value) Then
                ' The % in this format multiplies the value by 100. Example: 0.1234 is shown as
                ' "12.34 %".
                e.DisplayText = Microsoft.VisualBasic.Format(percentValue.GetValueOrDefault(0.0), "0.00 %")
            Else
                e.DisplayText = String.Empty
            End If

            ' A margin deficit takes priority over a maintenance deficit when choosing the colour.
            If inMarginDeficit Then
                e.Appearance.ForeColor = Main.Main.workspace.styles.marginLevel.foreColorMinimum.ToColor
            ElseIf inMaintenanceDeficit Then
                e.Appearance.ForeColor = Main.Main.workspace.styles.marginLevel.foreColorMaintenance.ToColor
            End If

        End If



    End Sub

    ''' <summary>
    ''' Handler for the context-menu item that is built while the form view is shown; it returns to
    ''' the grid view.
    ''' </summary>
    Private Sub GridViewMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.formView = False
    End Sub

    ''' <summary>
    ''' Lays the selector and the button out in a row after the label, with a 10-pixel gap taken
    ''' from the throttle constant.
    ''' </summary>
    Private Sub AdjustControlPositions()
        Dim offset As Integer = THROTTLE_UPDATES_SEC 'just using a random constant number as a offset between controls
        Me.AccountSelector.Left = Me.LabelAcc.Left + Me.LabelAcc.Width + offset
        Me.ButtonUpdate.Left = Me.AccountSelector.Left + Me.AccountSelector.Width + offset
    End Sub

    ''' <summary>
    ''' Must run before UpdateAccountGrid, which reads mAccountManager.
    ''' </summary>
    Private Sub DoOnCreate()
        InitializeAccountSelector(AccountSelector, ToolTip)
        mAccountManager = AccountSelector.AccountManager
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.accounts")
        End Get
    End Property

    ''' <summary>
    ''' The label follows the selector's visibility. When both are hidden, the button moves into the
    ''' label's place.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        Me.LabelAcc.Visible = AccountSelector.Visible
        AdjustControlPositions()

        ' Runs after AdjustControlPositions, so it overrides the button position computed there.
        If Me.LabelAcc.Visible = False Then ButtonUpdate.Left = LabelAcc.Left
        MyBase.OnLoadCore()
    End Sub

    ''' <summary>
    ''' Opens a positions window for the account picked by the row context menu. The window is added
    ''' to the workspace main group under a new id before it is displayed, with its update button
    ''' disabled and the account preselected.
    ''' </summary>
    Private Sub MenuItemOpenPositions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOpenPositions.Click
        If Not mSelectedAccount Is Nothing Then
            Dim AccountList As New PTFormOpenPositions(False, True, mSelectedAccount)

            Try
                'show the window
                Dim id As Guid = Main.Main.workspace.mainGroup.GetNewFormId()
                Dim groupWnd = Main.Main.workspace.mainGroup
                ' Registers the new form with the main group under the new id before it is
                ' displayed.
                groupWnd.AddForm(CType(AccountList, System.Windows.Forms.Form), GetType(PTWorkspaceWinOpenPositions), id)
                With AccountList
                    .ButtonUpdate.Enabled = False
                    .AccountManager.SelectedPerson = mSelectedAccount
                End With
                mainForm.DisplayForm(CType(AccountList, System.Windows.Forms.Form), id)
            Catch exc As Exception
                mMsgBox.ErrorMsg(exc)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Cleanup runs only if the close was not cancelled. The finally block makes sure the benchmark
    ''' stats and the closing entry are logged even if cleanup fails.
    ''' </summary>
    Private Sub PTFormAccounts_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If Not e.Cancel Then
            Try
                If Not mAccount Is Nothing Then
                    ' Detaching the handler stops account events from reaching a form that is
                    ' closing.
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                AccountSelector.Dispose()
            Catch exc As Exception
                mMsgBox.ErrorMsg(exc)
            Finally
                ' Logs the timing stats collected for UpdateRows during the form's lifetime.
                Models.Application.ApplicationModel.LogBenchmarkerStats("PTFormAccounts.UpdateRows", m_updateRowsBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug, True)
                Models.Application.ApplicationModel.Logger.WriteToLog("PTFormAccounts_FormClosing_CleanUpDone", LogLevel.Debug)
            End Try
        End If
    End Sub

    '13506
    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        ' Events can come in before the handle exists or while the form is closing, and such
        ' events are ignored.
        If Not Me.IsHandleCreated OrElse Me.IsDisposed OrElse Me.mClosing Then Exit Sub
        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("PTFormAccounts_Account_OnUpdate{0}", If(String.IsNullOrEmpty(e.ReloadReason), "", String.Format("({0})", e.ReloadReason))), LogLevel.Debug)
        Try
            SyncLock mLock
                ' Events for any account other than the bound one are ignored; the comparison is
                ' done under the lock because UpdateAccountGrid may be swapping mAccount.
                If mAccount.AccountNumber <> e.Account.AccountNumber Then Return
            End SyncLock

            ' The button is disabled during the reload; UpdateRows re-enables it in its Finally.
            Me.EnableUpdateButton(ButtonUpdate, False)
            UpdateCursor(Cursors.WaitCursor)

            UpdateRows(False, False, True)
        Catch exc As Exception
            mMsgBox.DebugMsg(exc, "PTFormAccounts.AccountUpdate")
        Finally
            If Not mClosing Then
                UpdateCursor(Cursors.Default)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Tells the base class whether a symbol's price matters here: True only if some stored balance
    ''' holds the symbol, and False before the first load and after any reset of mBalances.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As MibeVanPricesInterfaces.ISymbol) As Boolean
        SyncLock mLock
            If Not mBalances Is Nothing Then
                For Each b As BridgeTraderInterfaces.IBTAccountBalanceInfo In mBalances
                    If b.ContainsProduct(Symbol.SymbolLongName) Then Return True
                Next
            End If
            Return False
        End SyncLock
    End Function

    ''' <summary>
    ''' Records the ticked symbol and then runs a tick pass, which may be deferred by the throttle.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As MibeVanPricesInterfaces.ICompanyPrices)
        Try
            SyncLock CType(m_updatedProductsSinceUpdate, ICollection).SyncRoot
                ' Each symbol is kept only once, however many ticks come before the next pass.
                If Not m_updatedProductsSinceUpdate.Contains(companyPrice.Prices.SymbolLongName) Then
                    m_updatedProductsSinceUpdate.Add(companyPrice.Prices.SymbolLongName)
                End If
            End SyncLock

            UpdateRows(False, True, False)
        Catch exc As Exception
            mMsgBox.DebugMsg(exc, "")
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the bound account. On success the button stays disabled here, and UpdateRows
    ''' re-enables it the next time it runs, for example from Account_OnUpdate.
    ''' </summary>
    Private Sub ButtonUpdate_Click_SameAccount()
        Me.Cursor = Cursors.WaitCursor
        Try
            ButtonUpdate.Enabled = False
            ' The results of Reload reach the grid through the account's Update event and
            ' Account_OnUpdate, not through this method.
            mAccount.Reload()

        Catch exc As Exception
            EnableUpdateButton(ButtonUpdate, True)
            mMsgBox.ErrorMsg(exc)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateAccountGrid(True)
    End Sub

    ''' <summary>
    ''' Refreshes the grid. If the selector still points at the bound account, or no person is
    ''' selected while an account is bound, the account is only reloaded. Otherwise the selected
    ''' person's account is bound and the grid is cleared and fully reloaded.
    ''' </summary>
    Public Sub UpdateAccountGrid(ByVal forceBestFit As Boolean)
        Try
            Dim tmpaccount As BridgeTraderInterfaces.IBTAccount
            Me.EnableUpdateButton(ButtonUpdate, False)

            If Not mAccount Is Nothing Then
                ' Example: with account "A" bound and nothing selected, or with "A" selected, only
                ' a reload happens. Selecting "B" moves on to the switch below.
                If (Not String.IsNullOrEmpty(mAccount.AccountNumber) AndAlso mAccountManager.SelectedPerson Is Nothing) OrElse mAccount.AccountNumber = mAccountManager.SelectedPerson Then
                    ButtonUpdate_Click_SameAccount()
                    Return
                End If
                'account changed now do everything
            End If

            ' An invalid selection ends the update and re-enables the button.
            If Not AccountSelector.Validateperson(False) Then
                EnableUpdateButton(ButtonUpdate, True)
                Return
            End If
            UpdateCursor(Cursors.WaitCursor)

            'get all the balances for all accounts for the person
            tmpaccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(mAccountManager.SelectedPerson)

            ' Clearing the balances, moving the handler and replacing mAccount in one locked step
            ' means no in-flight pass or event can commit data for the old account after the
            ' switch.
            SyncLock mLock
                'clear the balances
                Me.mBalances = Nothing

                'whack the update handler
                If Not mAccount Is Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                'update the account so the update handler doesn't do the wrong reload and set that handler
                mAccount = tmpaccount
                AddHandler mAccount.Update, AddressOf Account_OnUpdate
            End SyncLock

            ' Rows of the old account are cleared before the new ones are loaded.
            PTAccountGridView.DataClear(False)
            UpdateRows(forceBestFit, False, True)

        Catch exc As Exception
            EnableUpdateButton(ButtonUpdate, True)
            mMsgBox.ErrorMsg(exc)
        Finally
            UpdateCursor(Cursors.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies the localized texts and then runs a full reload with best-fit columns so that the
    ''' cells and widths follow the new strings.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Try
            Me.EnableUpdateButton(ButtonUpdate, False)
            UpdateCursor(Cursors.WaitCursor)

            LabelAcc.Text = mStrings.GetValue("lbl.account")
            ButtonUpdate.Text = mStrings.GetValue("button.update")
            MenuItemOpenPositions.Text = mStrings.GetValue("title.open.positions")
            MenuItemFormView.Text = mStrings.GetValue("menu.account.form.view")
            ' During construction this returns at once, because no account is bound yet.
            UpdateRows(True, False, False)
        Catch exc As Exception
            mMsgBox.ErrorMsg(exc)
        Finally
            UpdateCursor(Cursors.Default)
        End Try
        MyBase.UpdateLanguage()
    End Sub


    ''**form view
    Private Sub MenuItemFormView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemFormView.Click
        Me.formView = True
    End Sub

    ''' <summary>
    ''' Closes the dock window that hosts this form when the form's settings have one, marking the
    ''' close as not cancelled first.
    ''' </summary>
    Private Sub CloseDockWindow()
        'the window could be part of the workspace, or in a Dock Panel
        If Me.Tag IsNot Nothing AndAlso TypeOf Me.Tag Is FormSettings AndAlso ((CType(Me.Tag, FormSettings)).AssociatedDockWindow IsNot Nothing) Then
            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("{0}.CloseDockWindow", Me.GetType.ToString()), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
        End If
    End Sub

    Private Const COL_SUFFIX_BASECUR As String = "BaseCur"
    ''' <summary>
    ''' Names of the hidden grid-view columns that hold each row's deficit flags for the draw
    ''' handler.
    ''' </summary>
    Private Const COL_INMARGINDEFICIT As String = "margindeficitstatus"
    Private Const COL_INMARGINMAINTENANCE As String = "marginmaintstatus"
    '**'private members
    Private Const COL_FV_HEADER As String = "header"
    Private Const COL_FV_DATA As String = "data"
    Private Const COL_FV_FIELDNAME As String = "fieldname"

    ''' <summary>
    ''' Rebuilds the row context menu on each right-click and records the account under the cursor
    ''' for the open-positions item.
    ''' </summary>
    Private Sub PTAccountGridView_ShowRowCellMenu(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PTAccountGridView.ShowRowCellMenu
        Dim mAcctGridView = CType(sender, PTGridDEBandedGridViewBase)

        Dim items = mAcctGridView.ContextMenu.Items
        items.Clear()

        Dim row As System.Data.DataRow = mAcctGridView.GetDataRow(e.HitInfo.RowHandle)
        If Not row Is Nothing Then
            ' In form view the only account shown is the bound one.
            If Me.formView Then
                mSelectedAccount = mAccount.AccountNumber
            Else
                If Not DBNull.Value.Equals(row("col.account")) Then
                    mSelectedAccount = CStr(row("col.account"))
                End If
            End If
            items.Add(MenuItemOpenPositions)
            ' Form view is offered only in grid view when exactly one balance is loaded, which
            ' matches the rule that a full reload with more than one balance leaves form view.
            If Not Me.formView AndAlso Not mBalances Is Nothing AndAlso mBalances.Count = 1 Then
                items.Add("-")
                items.Add(MenuItemFormView)
            ElseIf Me.formView Then
                items.Add("-")
                ' A new grid-view item with its own handler is created each time the menu opens in
                ' form view.
                Dim menuitemGridView = New System.Windows.Forms.ToolStripMenuItem
                menuitemGridView.Text = mStrings.GetValue("menu.account.grid.view")
                AddHandler menuitemGridView.Click, AddressOf GridViewMenuItem_Click
                items.Add(menuitemGridView)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first display runs a full reload and reveals the grid.
    ''' </summary>
    Private Sub PTFormAccounts_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        UpdateRows(False, False, True)
    End Sub

    ''' <summary>
    ''' Grid-view layout saved when the form view is entered and restored when the grid view is
    ''' rebuilt.
    ''' </summary>
    Public SavedGridView As PTXmlGrid = Nothing

    ''' <summary>
    ''' XML shape for a list of results, with each item serialized as a "row" element of
    ''' PTXmlCutLossResult.
    ''' </summary>
    Public Class PTXmlCutLossResults
        <XmlArrayItem(ElementName:="row", IsNullable:=False, Type:=GetType(PTFormAccounts.PTXmlCutLossResult))>
        Public queryresults As New ArrayList
    End Class
    ''' <summary>
    ''' One result row; each field is mapped to the XML element name given in its attribute.
    ''' </summary>
    Public Class PTXmlCutLossResult
        <XmlElement(ElementName:="transaction_count")>
        Public transactionCount As Double
        <XmlElement(ElementName:="activity_success")>
        Public activitySuccess As Double
        <XmlElement(ElementName:="activity_date")>
        Public activityDate As String
    End Class

#End Region

End Class
End Namespace
