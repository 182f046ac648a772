' Shows a per-product summary grid for one trading account: buy and sell quantities with their
' averages, net P&L and currency, with one row per account, product and base currency. The account
' starts as the current user's and can be switched through the account selector. The form listens
' to that account's Update event and rebuilds the grid in UpdateRows, which drops rows no longer
' in the summary and merges the rest in one bulk call. Price ticks pass through HasSymbolForUpdate
' and OnFormUpdatePriceCore, which refresh just the net P&L of rows whose product matches the
' symbol. mLock guards mAccount and mSpotSummary, the cached summary list that both paths read.
Imports PTStrings
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Models
Imports ProTrader.Utilities
Imports Models.Application.ApplicationModel
Imports ProTrader.Controls
Imports FxBPricesInterfaces
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views
Imports EvtaTro.ProTrader.Model.Interfaces
Imports EvtaTro.ProTrader.Model.Interfaces.LoggerConstants

Namespace Forms
Public Class PTFormAccountSummary
    Inherits PTFormAccountsGrid
    ''' <summary>
    ''' Benchmarkers for the full-rebuild path and the price-tick path, created in DoOnCreate and
    ''' logged with their statistics when the form closes.
    ''' </summary>
    Private m_updateRowsBM As IBenchmarker
    Private m_priceUpdateBM As IBenchmarker

    ''' <summary>
    ''' InitializeComponent must run before DoOnCreate, because DoOnCreate reads the AccountSelector
    ''' control and builds columns on PTAccountSummaryGridView.
    ''' </summary>
    Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()
        DoOnCreate()
        ' The first account shown is looked up by the current user's ID, and its Update event is
        ' hooked right away so later reloads reach Account_OnUpdate.
        mAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        AddHandler mAccount.Update, AddressOf Account_OnUpdate
    End Sub

    ''' <summary>
    ''' WORPKSPACE LOAD TEXT - see PTFormWorkspace Controls load for more info
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub OnWorkspaceLoad()
        ' Workspace loads refresh without best-fitting the columns, unlike a click on the update
        ' button, which passes True.
        UpdateAccountGrid(False)
    End Sub

#Region " Controls & Settings "

    Public ReadOnly Property AccountManager As PTAccountSelectorManager
        Get
            Return mAccountManager
        End Get
    End Property

#End Region

#Region " Grid Specific "

    ''' <summary>
    ''' Creates the grid columns with standard definitions
    ''' </summary>
    Private Sub CreateGridColumns()
        ' Columns are only created when the string table is available; otherwise the grid is left
        ' with no columns.
        If Not mStrings Is Nothing Then
            With PTAccountSummaryGridView
                ' Account, product and currency together form the match key that UpdateRows and
                ' OnFormUpdatePriceCore use to find a grid row, so renaming any of these keys must
                ' be done in all three places.
                .CreateDataColumn("col.account", GetType(System.String), Nothing, HorzAlignment.Far)
                .CreateDataColumn("col.product", GetType(System.String), Nothing, HorzAlignment.Near, , , , 1)
                .CreateDataColumn("col.buy.quantity", GetType(System.Int32), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 2, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing)
                ' The average price columns use the product price format and reference the
                ' col.product column, while net P&L at order 6 uses the non-price value format.
                .CreateDataColumn("col.average.buy", GetType(System.Decimal), Nothing, HorzAlignment.Far, , ptGridFormatType.ProductPriceString, , 3, , , -1, , "col.product")
                .CreateDataColumn("col.sell.quantity", GetType(System.Int32), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 4, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing)
                .CreateDataColumn("col.average.sell", GetType(System.Decimal), Nothing, HorzAlignment.Far, , ptGridFormatType.ProductPriceString, , 5, , , -1, , "col.product")
                .CreateDataColumn("col.net.p.and.l", GetType(System.Decimal), Nothing, HorzAlignment.Far, , ptGridFormatType.NonPriceValueString, , 6)
                .CreateDataColumn("col.currency", GetType(System.String), Nothing, HorzAlignment.Near, , , , 7)
                .CreateLayout(Windows.Forms.DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
            End With
        End If
    End Sub

    Private Sub AdjustControlPositions()
        ' The label's left offset doubles as the gap between controls; for example, with LabelAcc
        ' at Left 8 and Width 50 the selector lands at 66, and with a selector 120 wide the button
        ' lands at 194.
        Dim LeftDefault As Int32 = LabelAcc.Left
        Dim MeasureLabel As New Label
        MeasureLabel.AutoSize = True

        AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + LeftDefault
        ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + LeftDefault
    End Sub

    Private mAccountManager As PTAccountSelectorManager
    ''' <summary>
    ''' Guards mAccount and mSpotSummary, which are swapped on the button path and read from
    ''' account-update and price-update callbacks.
    ''' </summary>
    Private mLock As Object = New Object
    Private mAccount As IBTAccount
    ''' <summary>
    ''' Last summary list merged into the grid. It is set to Nothing while UpdateRows rebuilds, so
    ''' price ticks and HasSymbolForUpdate see no products until the new list is committed.
    ''' </summary>
    Private mSpotSummary As List(Of IBTAccountProductSummary)
    Private mRadioButtonClickParametersArray() As Object = New Object(1) {}
    Private mComboSelectionParametersArray() As Object = New Object(1) {}
    Private mPTGridBeforeSortParametersArray() As Object = New Object(1) {}
    Private mPendingSymbolUpdateList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Updates grid rows with new values from Account Summary
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateRows(forceBestFit As Boolean)

        Try
            Using (CreateBenchmarkingSection(m_updateRowsBM, "all"))
                Dim bulkUpdateList As New List(Of PTGridDEView.bulkMatchUpdateData)
                ' Exiting here still disposes the benchmark section and runs the Finally block, so
                ' the update button is re-enabled even when no account is set.
                If mAccount Is Nothing Then Exit Sub
                Dim updateRowAccount As String
                Dim summaries As List(Of IBTAccountProductSummary)
                SyncLock mLock
                    Using (CreateBenchmarkingSection(m_updateRowsBM, "getspotsummaries"))
                        ' The summaries and the account number are read together under the lock,
                        ' so the number recorded here matches the list being applied.
                        summaries = mAccount.SpotSummaries
                    End Using
                    If summaries Is Nothing Then Exit Sub
                    mSpotSummary = Nothing
                    updateRowAccount = mAccount.AccountNumber
                End SyncLock

                Using (CreateBenchmarkingSection(m_updateRowsBM, "checkforbadsummaryrows"))
                    Dim summaryGridRows As PTGridTable
                    Using (CreateBenchmarkingSection(m_updateRowsBM, "summarygriddatarows"))
                        ' An empty filter string queries every row currently in the grid, and each
                        ' one is checked against the fresh summaries.
                        summaryGridRows = PTAccountSummaryGridView.DataQueryRows("")
                    End Using
                    For Each row In summaryGridRows
                        Using (CreateBenchmarkingSection(m_updateRowsBM, "checkexistingrows"))
                            Dim gridRowMatchesASummaryRow As Boolean = False
                            For Each summary In summaries
                                ' When the form is closing the inner search stops early. The row
                                ' is then treated as unmatched and queued for removal, which does
                                ' no harm because the form is going away.
                                If (mClosing) Then Exit For
                                Using (CreateBenchmarkingSection(m_updateRowsBM, "checkforcategorymatch"))
                                    ' The account number is read live here rather than from
                                    ' updateRowAccount, so if the account changed mid-pass every
                                    ' old row fails to match and is queued for cancellation.
                                    If row.Item("col.account").ToString = mAccount.AccountNumber _
                                      AndAlso row.Item("col.product").ToString = summary.Product _
                                        AndAlso row.Item("col.currency").ToString = summary.BaseCurrency Then
                                        '' we've found a match so break out of the current loop
                                        gridRowMatchesASummaryRow = True
                                        Exit For
                                    End If
                                End Using
                            Next summary
                            If Not gridRowMatchesASummaryRow Then
                                '' we need to remove the bad row from the grid
                                '' since this row is not present in the latest account summary
                                Using (CreateBenchmarkingSection(m_updateRowsBM, "markfordeletion"))
                                    ' A row holding only the three key columns, wrapped with no
                                    ' update data, marks the matching grid row for removal in the
                                    ' bulk merge.
                                    Dim cancelRow As New PTGridRow
                                    cancelRow(("col.account")) = row(("col.account"))
                                    cancelRow(("col.product")) = row(("col.product"))
                                    cancelRow(("col.currency")) = row(("col.currency"))
                                    '' add this row to  a list that will be used later to bulk update/cancel
                                    '' here, it will be cancelled
                                    bulkUpdateList.Add(New PTGridDEView.bulkMatchUpdateData(cancelRow))
                                End Using
                            End If
                        End Using
                    Next row
                End Using
                Using (CreateBenchmarkingSection(m_updateRowsBM, "updatesummaries"))
                    For Each summary In summaries
                        If (mClosing) Then Exit For
                        Using (CreateBenchmarkingSection(m_updateRowsBM, "updatesummaryrow"))

                            ' Every summary gets an entry carrying the key columns and the values
                            ' from rowData, and the key row is passed again as the third argument;
                            ' unchanged rows are still included.
                            Dim rowMatchColumns As New PTGridRow
                            Dim rowUpdateColumns As New PTGridRow

                            Using (CreateBenchmarkingSection(m_updateRowsBM, "getrowdata"))
                                rowUpdateColumns = rowData(summary)
                            End Using
                            rowMatchColumns(("col.account")) = mAccount.AccountNumber
                            rowMatchColumns(("col.product")) = summary.Product
                            rowMatchColumns(("col.currency")) = summary.BaseCurrency
                            '' add this row to  a list that will be used later to bulk update
                            bulkUpdateList.Add(New PTGridDEView.bulkMatchUpdateData(rowMatchColumns, rowUpdateColumns, rowMatchColumns))
                        End Using
                    Next summary

                End Using

                Dim gridUpdateSuccess As Boolean = False

                SyncLock mLock

                    ' The result is committed only if the account was not switched while the lists
                    ' were being built. If UpdateAccountGrid swapped the account meanwhile, this
                    ' pass is dropped and mSpotSummary stays Nothing until the newer pass commits.
                    If (mAccount.AccountNumber = updateRowAccount) Then

                        mSpotSummary = summaries
                        gridUpdateSuccess = True
                    End If
                End SyncLock

                If (gridUpdateSuccess) Then
                    Using (CreateBenchmarkingSection(m_updateRowsBM, "mergedata"))
                        PTAccountSummaryGridView.MergeData(bulkUpdateList, forceBestFit)
                    End Using
                End If

            End Using
        Catch ex As Exception
            ' Failures are logged rather than shown, since this method also runs from account
            ' events and the Shown handler, where no user action is waiting.
            mMsgBox.LogErrorMsg("ptformaccountsummary_updaterows", ex)
        Finally
            ' Runs on every exit, including the early Exit Sub paths. Apart from the failed or
            ' rejected update clicks, this is where the update button is turned back on.
            EnableUpdateButton(ButtonUpdate, True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the non-key cells for one summary. A side with zero quantity gets Nothing for both
    ''' its quantity and its average, leaving those cells blank rather than showing 0.
    ''' </summary>
    Private Function rowData(accSum As IBTAccountProductSummary) As PTGridRow
        Dim data As New PTGridRow

        If accSum.QuantityBuy = 0 Then
            data(("col.buy.quantity")) = Nothing
            data(("col.average.buy")) = Nothing
        Else
            Using (CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-buyqty"))
                data(("col.buy.quantity")) = accSum.QuantityBuy
            End Using
            Using (CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-avgbuypremium"))
                data(("col.average.buy")) = accSum.AverageBuy
            End Using
        End If

        If accSum.QuantitySell = 0 Then
            data(("col.sell.quantity")) = Nothing
            data(("col.average.sell")) = Nothing
        Else
            Using (CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-sellqty"))
                data(("col.sell.quantity")) = accSum.QuantitySell
            End Using
            Using (CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-avgsellpremium"))
                data(("col.average.sell")) = accSum.AverageSell
            End Using
        End If

        ' Net P&L is filled by the same helper that the price-tick path uses, so both paths
        ' produce that cell the same way.
        rowPriceData(data, accSum, m_updateRowsBM)

        Return data

    End Function
    ''' <summary>
    ''' Sets only the net P&amp;L cell. If reading NetPNL throws, the cell is set to Nothing and the
    ''' error goes to the debug message, so one bad product does not abort the whole merge.
    ''' </summary>
    Private Sub rowPriceData(ByRef data As PTGridRow, ByRef accSum As IBTAccountProductSummary, bm As IBenchmarker)

        Using (CreateBenchmarkingSection(bm, "getrowpricedata"))
            Try
                data(("col.net.p.and.l")) = accSum.NetPNL
            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, "UpdateRow (" & accSum.Product & ")")
                data(("col.net.p.and.l")) = Nothing
            End Try
        End Using
    End Sub

    Private Sub DoOnCreate()
        InitializeAccountSelector(AccountSelector, ToolTip)

        ' The selector's manager is cached so UpdateAccountGrid can read SelectedPerson without
        ' going through the control each time.
        mAccountManager = AccountSelector.AccountManager

        CreateGridColumns()

        m_updateRowsBM = GetDebugBenchmarker()
        m_priceUpdateBM = GetDebugBenchmarker()
    End Sub
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.account.summary")
        End Get
    End Property
#End Region

    Protected Overrides Sub OnLoadCore()
        LabelAcc.Text = mStrings.GetValue("lbl.account")
        ButtonUpdate.Text = mStrings.GetValue("button.update")

        ' Positions are computed before visibility is applied, so the next steps may still move
        ' the button when the label ends up hidden.
        AdjustControlPositions()
        ' The filter panel, label and button follow the selector's visibility, so a form without a
        ' selector shows only the grid.
        PanelFilter.Visible = AccountSelector.Visible
        LabelAcc.Visible = AccountSelector.Visible
        ButtonUpdate.Visible = AccountSelector.Visible
        '' remove left alignment if this control is not visible
        If Not LabelAcc.Visible Then
            ButtonUpdate.Left = LabelAcc.Left
        End If
        MyBase.OnLoadCore()
    End Sub
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' The grid takes the workspace grid style after the base style update has been applied.
        PTAccountSummaryGridView.Style = Main.Main.workspace.styles.grid
    End Sub

    Private Sub PTFormAccountSummary_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        ' Cleanup runs only when no other handler has cancelled the close, so a cancelled close
        ' keeps the subscription and the selector alive.
        If Not e.Cancel Then
            Try
                If (mAccount IsNot Nothing) Then
                    ' unsubscribe from account updates  
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                '' Clean up the AccountSelector control and unhook from the accounts.
                AccountSelector.Dispose()

            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            Finally
                ' Benchmark statistics are written in Finally, so they are logged even if
                ' unsubscribing or disposing the selector throws.
                LogBenchmarkerStats("PTFormAccountSummary.UpdateRows", m_updateRowsBM, LogLevel.DEBUG, True)
                LogBenchmarkerStats("PTFormAccountSummary price update", m_priceUpdateBM, LogLevel.DEBUG, True)
                Logger.WriteToLog("PTFormAccountSummary_FormClosing_CleanUpDone", LogLevel.DEBUG)
            End Try
        End If
    End Sub

    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        ' Events that arrive before the window handle exists, after disposal or during closing are
        ' ignored, so no grid work is done on a dead form.
        If Me.IsHandleCreated AndAlso (Not Me.IsDisposed) And (Not mClosing) Then

            Logger.WriteToLog(String.Format("PTFormAccountSummary_Account_OnUpdate{0}", If(Not String.IsNullOrEmpty(e.ReloadReason), String.Format("({0})", e.ReloadReason), "")), LogLevel.DEBUG)

            Try
                ' Only update the summary grid if this is a relevant account for which we have subscribed to updates
                SyncLock mLock
                    ' Exit Try skips the grid update for events from other accounts but still runs
                    ' Finally, which resets the cursor.
                    If (mAccount.AccountNumber <> e.Account.AccountNumber) Then
                        Exit Try
                    End If
                End SyncLock
                UpdateCursor(Cursors.WaitCursor)
                Try
                    UpdateRows(False)
                Catch ex As Exception
                    ' The cursor is reset here and again in the outer Finally; the second reset
                    ' covers the path without an error.
                    UpdateCursor(Cursors.Default)
                    mMsgBox.DebugMsg(ex, "PTFormAccountSummary.AccountUpdate")
                End Try
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "PTFormAccountSummary.AccountUpdate")
            Finally
                UpdateCursor(Cursors.Default)
            End Try
        End If
    End Sub

    Protected Overrides Function HasSymbolForUpdate(Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        SyncLock mLock
            ' Checks the cached summaries for a product equal to the symbol's long name. While a
            ' rebuild is in progress the cache is Nothing, so the result is False.
            If Not mSpotSummary Is Nothing Then
                For Each accSummary In mSpotSummary
                    If accSummary.Product = Symbol.SymbolLongName Then Return True
                Next
            End If
        End SyncLock
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
        Using (CreateBenchmarkingSection(m_priceUpdateBM, "all"))

            Dim summaryCopy As New List(Of IBTAccountProductSummary)

            SyncLock mLock
                ' Exiting inside SyncLock and Using releases the lock and closes the benchmark
                ' section. A tick with no cached summaries changes nothing.
                If mSpotSummary Is Nothing OrElse mSpotSummary.Count = 0 Then Exit Sub

                ' The list is copied under the lock and then scanned without it, so a concurrent
                ' UpdateRows replacing mSpotSummary does not disturb this loop.
                summaryCopy.AddRange(mSpotSummary.ToArray())
            End SyncLock

            Dim bulkUpdateList As New List(Of PTGridDEView.bulkMatchUpdateData)
            For Each summaryRow In summaryCopy
                ' A tick for one symbol touches only the rows whose product equals that symbol's
                ' long name; for example, a tick for one product updates all of its base-currency
                ' rows for this account and leaves the rest alone.
                If summaryRow.Product = companyPrice.Symbol.SymbolLongName Then ' we got a match
                    Using (CreateBenchmarkingSection(m_priceUpdateBM, "updatesummaryprice"))
                        Dim rowMatchColumns As New PTGridRow
                        Dim rowUpdateColumns As New PTGridRow
                        rowMatchColumns("col.account") = mAccount.AccountNumber
                        rowMatchColumns("col.product") = summaryRow.Product
                        rowMatchColumns("col.currency") = summaryRow.BaseCurrency

                        ' Only the net P&L cell is sent. Quantities and averages keep the values
                        ' from the last full rebuild.
                        rowPriceData(rowUpdateColumns, summaryRow, m_priceUpdateBM)
                        '' add this row to  a list that will be used later to bulk update
                        bulkUpdateList.Add(New PTGridDEView.bulkMatchUpdateData(rowMatchColumns, rowUpdateColumns, False))

                    End Using
                End If
            Next
            Using (CreateBenchmarkingSection(m_priceUpdateBM, "mergedata"))
                ' Best fit is never forced on ticks, so frequent price updates do not keep
                ' resizing columns.
                PTAccountSummaryGridView.MergeData(bulkUpdateList, False)
            End Using
        End Using
    End Sub
#Region "PTWaitButton"

    Private Sub ButtonUpdate_Click_SameAccount()
        Try
            ' The button stays disabled after a successful reload call; within this form it is
            ' re-enabled by UpdateRows or by a failure.
            ButtonUpdate.Enabled = False
            ' Reload is called on the current account object, so no handlers are swapped and the
            ' grid is not cleared on this path.
            mAccount.Reload()
        Catch ex As Exception
            EnableUpdateButton(ButtonUpdate, True)
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateAccountGrid(True)
    End Sub

    Private Sub UpdateAccountGrid(ByVal forceBestFit As Boolean)
        Try
            ' The button is disabled first so repeated clicks cannot start overlapping reloads or
            ' account swaps.
            EnableUpdateButton(ButtonUpdate, False)
            ' We don't have the person selector so just update the current data
            If Not AccountSelector.Visible Then
                ButtonUpdate_Click_SameAccount()
                Exit Sub
            End If

            ' A failed validation re-enables the button at once, since no update will follow to do
            ' it.
            If Not AccountSelector.Validateperson(False) Then
                EnableUpdateButton(ButtonUpdate, True)
                Exit Sub
            End If

            ' The button stays disabled from here on. Within this form, only UpdateRows or a
            ' failure turns it back on.
            ButtonUpdate.Enabled = False
            ' If we already have an account for an initialized person (with no account number set)
            ' or from the same person just reload the account
            If (mAccount IsNot Nothing AndAlso (Not AccountSelector.Visible OrElse mAccountManager.SelectedPerson Is Nothing OrElse mAccount.AccountNumber = mAccountManager.SelectedPerson)) Then
                ' When no person is selected, or the selected person equals the current account
                ' number, the existing account is reloaded instead of being replaced.
                ButtonUpdate_Click_SameAccount()
                Exit Sub
            End If

            'we need to update
            UpdateCursor(Cursors.WaitCursor)

            SyncLock mLock
                ' The account swap happens under mLock, so an UpdateRows pass already running for
                ' the old account sees a different number at its commit check and discards its
                ' result.
                Dim newAccount As IBTAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(mAccountManager.SelectedPerson)

                ' The handler is removed from the old account before the new one is hooked, so
                ' events from the previous account stop reaching this form.
                If (Not mAccount Is Nothing) Then
                    ' unsubscribe from account updates  
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If
                mAccount = newAccount
                ' also subscribe to account updates
                AddHandler mAccount.Update, AddressOf Account_OnUpdate

            End SyncLock

            ' The grid is emptied before the first fill for the new account, so rows of the
            ' previous account do not remain visible during the rebuild.
            PTAccountSummaryGridView.DataClear(False)
            UpdateRows(forceBestFit)

        Catch ex As Exception
            EnableUpdateButton(ButtonUpdate, True)
            mMsgBox.ErrorMsg(ex)
        Finally
            UpdateCursor(Cursors.Default)
        End Try
    End Sub
#End Region

    Public Overrides Sub UpdateLanguage()
        Try
            UpdateCursor(Cursors.WaitCursor)

            LabelAcc.Text = mStrings.GetValue("lbl.account")
            ButtonUpdate.Text = mStrings.GetValue("button.update")
            ' The grid is rebuilt with best fit after the texts change, before the base class
            ' applies its own language update.
            UpdateRows(True)

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormAccountSummary.UpdateLanguage")
        Finally
            UpdateCursor(Cursors.Default)
        End Try

        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' When the form's Tag holds FormSettings with a dock window, closes that window after marking
    ''' the close as not cancelled and logs it; with any other Tag it does nothing.
    ''' </summary>
    Private Sub CloseDockWindow()
        If Not Me.Tag Is Nothing Then
            If TypeOf Me.Tag Is FormSettings Then
                Dim settings = CType(Me.Tag, FormSettings)
                If Not settings.AssociatedDockWindow Is Nothing Then
                    settings.IsFormCloseCancelled = False
                    settings.AssociatedDockWindow.Close()
                    Logger.WriteToLog(Me.GetType.ToString & ".CloseDockWindow", LogLevel.DEBUG)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Force update stream data for the first time
    ''' </summary>
    Private Sub PTFormAccountSummary_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The first fill runs once the form is shown and calls UpdateRows directly, without the
        ' selector validation that the button path applies.
        UpdateRows(False)
    End Sub
End Class
End Namespace
