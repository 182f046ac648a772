' Shows the user's closed and cancelled positions in a grid and keeps it refreshed when the filter
' or account changes. The positions are fetched on a thread-pool thread (RefreshRows, then
' GetClosedPositions), stored in mPositions, and then turned into grid rows on the UI thread by
' createRows. The date filter works in two places: the report coverage and anchor date limit what
' the account returns, and createRows filters again by order date against the picker. While a
' fetch runs, the filter controls are disabled, and the Finally block in createRows turns them
' back on. The form subscribes to the account's Update event in the constructor, moves the
' subscription when the account changes, and removes it on closing.
Option Strict On

Imports ProTrader.Utilities

Imports FxBPricesInterfaces
Imports EvtaTro.ProTrader.Model.Interfaces
Imports BridgeTraderInterfaces
Imports ProTrader.Controls

Namespace Forms
Public Class PTFormClosedCancelledPositions
    Inherits ProTrader.Forms.PTFormAccountsGrid

    ''' <summary>
    ''' Debug benchmarker that every grid build and server fetch opens nested timing sections on;
    ''' its statistics are logged once, when the form closes.
    ''' </summary>
    Private m_updateGridBM As EvtaTro.ProTrader.Model.Interfaces.IBenchmarker


    ''' <summary>
    ''' DoOnCreate must run after InitializeComponent because it sets the picker and builds grid
    ''' columns on designer-created controls. The form then starts on the current user's account and
    ''' subscribes to its Update event so that server-side changes refresh the grid.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()

        mAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(Base.PTUser.currentUser.ID)
        AddHandler mAccount.Update, AddressOf Account_OnUpdate

    End Sub

    ''' <summary>
    ''' When a workspace loads the form, it runs the same account check and refresh as the Update
    ''' button, but without forcing a best fit of the columns.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        UpdateClosedPositionsGrid(False)
    End Sub

    'the users selected Account
    Private mAccountManager As PTAccountSelectorManager

    'The Bridgetrader account used for the grid
    Private mAccount As IBTAccount

    'Date optionselector
    Private Enum dtSelections
        ''' <summary>
        ''' No date filter: the picker is disabled and pinned to its maximum date.
        ''' </summary>
        All
        Before
        ''' <summary>
        ''' Keeps only orders on the picker's date; the trailing underscore is needed because On is
        ''' a keyword.
        ''' </summary>
        On_
        After
    End Enum

    ''' <summary>
    ''' The active filter. It is read both by createRows on the UI thread and by GetClosedPositions
    ''' on the worker thread to pick the report coverage.
    ''' </summary>
    Private mByDateSelection As dtSelections

    ''' <summary>
    ''' Picker date captured by the last RefreshRows call and passed to the server fetch;
    ''' DateTimePicker_ValueChanged compares new dates against it to decide whether the held
    ''' positions can be re-filtered locally.
    ''' </summary>
    Private mClosedPosAnchorDate As Date
    ''' <summary>
    ''' Positions last returned by the server. GetClosedPositions replaces this list on a worker
    ''' thread, and createRows reads it on the UI thread after the Invoke.
    ''' </summary>
    Private mPositions As ArrayList
    Dim mClosedCanceledActivated As Boolean = False

#Region " Language and Style "
    Public ReadOnly Property AccountManager() As PTAccountSelectorManager
        Get
            Return mAccountManager
        End Get
    End Property

    ''' <summary>
    ''' Lays the filter bar out from left to right with a 5 pixel gap, and a double gap before the
    ''' account label. For example, a 60 pixel wide date label at 5 puts the combo at 70. When the
    ''' account selector is hidden, the Update button takes the account label's place.
    ''' </summary>
    Private Sub AdjustControlPositions()

        Dim iGap As Integer = 5

        LabelAcc.AutoSize = True
        LabelByDate.AutoSize = True

        LabelByDate.Left = iGap
        ComboBoxDate.Left = LabelByDate.Left + LabelByDate.Width + iGap

        DateTimePicker.Left = ComboBoxDate.Left + ComboBoxDate.Width + iGap

        LabelAcc.Left = DateTimePicker.Left + DateTimePicker.Width + (iGap * 2)
        AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + iGap

        If AccountSelector.Visible Then
            ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + iGap
        Else
            ButtonUpdate.Left = LabelAcc.Left
        End If
    End Sub
    ''' <summary>
    ''' Defines the grid schema. The "pos" and "strike_precision" columns are hidden and carry the
    ''' position object (used by the hover tooltip) and the strike decimal places (used as the
    ''' format source of col.strike). col.closed and col.requested.price format their prices by the
    ''' value in col.product.
    ''' </summary>
    Private Sub CreateGridColumns()
        'exit in case the grid is created in the designer
        If mStrings Is Nothing Then Exit Sub


        ' The order number column is also the row key that MergeData matches on in createRows.
        PTClosedPositionsGridView.CreateDataColumn("col.order.number", GetType(System.Int32), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        If Main.Main.ptApplication.ShowClientOrderID Then
            PTClosedPositionsGridView.CreateDataColumn("col.client.order.id", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        End If
        PTClosedPositionsGridView.CreateDataColumn("pos", GetType(IBTPosition), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("strike_precision", GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        PTClosedPositionsGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.order.date", GetType(Date), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 2, DevExpress.Utils.FormatType.DateTime, Nothing, -1, Nothing, "{0:g}", Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.product", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 3, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.buy.or.sell", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 4, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.expiry", GetType(Date), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceFormatString, False, 5, DevExpress.Utils.FormatType.DateTime, Nothing, -1, Nothing, "other.format.option.sheet.date.pattern", Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 6, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.type", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 7, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.order.type", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.status", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 16, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.quantity", GetType(Int32), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 9, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.opened", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 10, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.closed", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 11, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.requested.price", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 12, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.product", "lbl.no.applicable", Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.realised.pl", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.NonPriceValueString, False, 13, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.conversion.rate", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 14, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.fees", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.NonPriceValueString, False, 15, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTClosedPositionsGridView.CreateDataColumn("col.currency", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 15, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        PTClosedPositionsGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
    End Sub

    ''' <summary>
    ''' Rebuilds every row from mPositions. The grid is cleared first, so a Nothing list leaves it
    ''' empty. Each position is filtered by order number and date, mapped to a key row and a data
    ''' row, and then all rows are merged in one MergeData call. The Finally block re-enables the
    ''' filter controls on every exit path, including the early exits, which ends the disabled
    ''' period that RefreshRows and DateTimePicker_ValueChanged start.
    ''' </summary>
    Private Sub createRows(ByVal forceBestFit As Boolean)
        Try
            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "createrows")
                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "cleardata")
                    PTClosedPositionsGridView.DataClear(False)
                End Using

                If mPositions Is Nothing Then
                    Exit Sub
                End If

                Dim PTClosedPositionsDS As New List(Of PTGridDEView.bulkMatchUpdateData)
                Dim position As IBTPosition
                For Each position In mPositions
                    Using closedbm As EvtaTro.ProTrader.Model.Interfaces.IBenchmarkingSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "closedpos")
                        ' Stops building as soon as the form starts closing, so rows are never
                        ' merged into a grid that is being torn down.
                        If mClosing Then
                            Exit Sub
                        End If

                        Dim included As Boolean
                        Using tobeInluded As EvtaTro.ProTrader.Model.Interfaces.IBenchmarkingSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "checktoinclude")
                            included = True
                            ' Positions with order number 0 are never shown, whatever the date
                            ' filter is.
                            If position.OrderNumber = 0 Then
                                included = False
                            End If

                            If included Then
                                ' CompareDates compares the order date with the picker date: On_
                                ' keeps a result of zero, After keeps a result above zero and
                                ' Before keeps a result below zero. All leaves every included
                                ' position in.
                                Select Case mByDateSelection
                                    Case dtSelections.All
                                    Case dtSelections.On_
                                        included = ProTrader.Utilities.Conversion.CompareDates(position.OrderDate, DateTimePicker.Value) = 0
                                    Case dtSelections.After
                                        included = ProTrader.Utilities.Conversion.CompareDates(position.OrderDate, DateTimePicker.Value) > 0
                                    Case dtSelections.Before
                                        included = ProTrader.Utilities.Conversion.CompareDates(position.OrderDate, DateTimePicker.Value) < 0
                                End Select
                            End If
                        End Using

                        If included Then
                            Dim keyRow As New PTGridRow
                            Dim dataRow As New PTGridRow

                            ' The key row holds only the order number as a string, and is passed
                            ' as both the match key and the third argument of bulkMatchUpdateData.
                            keyRow.idxValue("col.order.number") = CStr(position.OrderNumber)
                            dataRow.idxValue("pos") = position
                            If Main.Main.ptApplication.ShowClientOrderID Then
                                dataRow.idxValue("col.client.order.id") = position.ClientOrderID
                            End If

                            If position.isBuy Then
                                ' Buy/sell, type and status cells store resource keys, not text,
                                ' because those columns use ResourceDisplayString and are
                                ' translated at display time.
                                dataRow.idxValue("col.buy.or.sell") = "lbl.order.buy"
                            Else
                                dataRow.idxValue("col.buy.or.sell") = "lbl.order.sell"
                            End If

                            ' Spot positions get no expiry or strike. Other positions get an
                            ' expiry, and options also get a strike and its precision, with
                            ' knock-out strategies shown as their own put/call types.
                            If position.isSpot Then
                                dataRow.idxValue("col.type") = "lbl.order.type.cash"
                            Else
                                dataRow.idxValue("col.expiry") = position.ExpirationDate

                                If position.isOption Then
                                    dataRow.idxValue("strike_precision") = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(position.Product, position.ExpirationDate)
                                    dataRow.idxValue("col.strike") = position.Strike
                                    ' The direct cast to CBTPosition throws InvalidCastException
                                    ' for any other IBTPosition implementation, and that exception
                                    ' ends the whole rebuild.
                                    Dim strategy As OptionStrategies = CType(position, CBTPosition).Strategy

                                    If position.isPut Then
                                        dataRow.idxValue("col.type") = If(strategy = OptionStrategies.OptionStrategyKnockOut,
                                                                          "lbl.order.type.knockoutput", "lbl.order.type.put")
                                    Else
                                        dataRow.idxValue("col.type") = If(strategy = OptionStrategies.OptionStrategyKnockOut,
                                                                          "lbl.order.type.knockoutcall", "lbl.order.type.call")
                                    End If
                                Else
                                    dataRow.idxValue("col.type") = "lbl.order.type.forward"
                                End If
                            End If

                            Dim uppertype As String = CType(position, CBTPosition).orderTypeStr

                            'the below logic is also use in the worksheet (read AccountMgr.cls
                            If uppertype.Equals("MGNCALL", StringComparison.InvariantCultureIgnoreCase) Then
                                dataRow.idxValue("col.order.type") = mStrings.GetValue("lbl.order.margincall")
                            ElseIf uppertype.Equals("BARRIER", StringComparison.InvariantCultureIgnoreCase) Then
                                dataRow.idxValue("col.order.type") = mStrings.GetValue("lbl.order.barrierhit")
                            Else
                                dataRow.idxValue("col.order.type") = ProTrader.Utilities.Format.FormatOrderType(position)
                            End If

                            If position.isCancelled Then
                                dataRow.idxValue("col.status") = "lbl.order.status.cancelled"
                            Else
                                dataRow.idxValue("col.status") = "lbl.order.status.closed"
                            End If

                            dataRow.idxValue("col.account") = position.AccountNumber
                            dataRow.idxValue("col.order.date") = position.OrderDate
                            dataRow.idxValue("col.product") = position.Product

                            dataRow.idxValue("col.quantity") = position.Quantity
                            ' Cancelled orders have no fill, P&L, fees or conversion rate, so
                            ' those cells stay empty and only quantity and the other descriptive
                            ' fields are filled.
                            If Not position.isCancelled Then
                                Using posvaluesbm As EvtaTro.ProTrader.Model.Interfaces.IBenchmarkingSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "posvalues")
                                    dataRow.idxValue("col.closed") = position.Filled
                                    dataRow.idxValue("col.realised.pl") = position.PnL
                                    dataRow.idxValue("col.fees") = position.Fees
                                    dataRow.idxValue("col.conversion.rate") = position.CloseExchangeRate
                                End Using

                            End If
                            ' The requested price is set only when the nullable has a value, so
                            ' the column's own handling of empty cells applies otherwise.
                            If position.RequestedPrice.HasValue Then
                                dataRow.idxValue("col.requested.price") = position.RequestedPrice
                            End If
                            dataRow.idxValue("col.currency") = position.BaseCurrency
                            ' An open fill of 0 is left blank instead of showing zero.
                            If position.OpenFilled <> 0 Then
                                dataRow.idxValue("col.opened") = position.OpenFilled
                            End If

                            PTClosedPositionsDS.Add(New PTGridDEView.bulkMatchUpdateData(keyRow, dataRow, keyRow))

                        End If
                    End Using

                Next
                ' MergeData is skipped when nothing passed the filter, so the grid stays as
                ' DataClear left it.
                If PTClosedPositionsDS.Count > 0 Then
                    Using mergebm As EvtaTro.ProTrader.Model.Interfaces.IBenchmarkingSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "mergedata")
                        PTClosedPositionsGridView.MergeData(PTClosedPositionsDS, forceBestFit)
                    End Using

                End If
            End Using

        Finally
            EnableFilterUpdateControls(True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies translated captions and rebuilds the date combo's items in the order All, On_,
    ''' After, Before. Replacing the items loses the selection, which is why UpdateLanguage saves
    ''' and restores the index around this call.
    ''' </summary>
    Private Sub SetLanguage()

        LabelAcc.Text = mStrings.GetValue("lbl.account")
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        LabelByDate.Text = mStrings.GetValue("lbl.by.date")
        Models.PTListItem(Of dtSelections).SetControl(ComboBoxDate, New List(Of Models.PTListItem(Of dtSelections)) _
                                 From {New Models.PTListItem(Of dtSelections)(dtSelections.All, mStrings.GetValue("cbo.open.pos.by.date.all")), _
                                       New Models.PTListItem(Of dtSelections)(dtSelections.On_, mStrings.GetValue("cbo.open.pos.by.date.on")), _
                                       New Models.PTListItem(Of dtSelections)(dtSelections.After, mStrings.GetValue("cbo.open.pos.by.date.after")), _
                                       New Models.PTListItem(Of dtSelections)(dtSelections.Before, mStrings.GetValue("cbo.open.pos.by.date.before"))}, -1)

        ToolTip.SetToolTip(ButtonUpdate, mStrings.GetValue("ttip.button.open.pos.update"))
    End Sub
#End Region


    ''' <summary>
    ''' Starts the filter at On_ to match the combo index that OnLoadCore selects later. It also
    ''' creates the columns, wires the account selector and obtains the benchmarker.
    ''' </summary>
    Private Sub DoOnCreate()
        SetDateSelection(dtSelections.On_)
        CreateGridColumns()
        InitializeAccountSelector(AccountSelector, ToolTip)
        mAccountManager = AccountSelector.AccountManager

        m_updateGridBM = Models.Application.ApplicationModel.GetDebugBenchmarker()
    End Sub

    ''' <summary>
    ''' Builds the hover tooltip from the position object stored in the hidden "pos" column of the
    ''' hovered row.
    ''' </summary>
    Private Sub PTClosedPositionsGridView_HoverRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PTClosedPositionsGridView.HoverRowCell
        Dim dataRow As System.Data.DataRow = DirectCast(sender, PTGridDEBandedGridViewBase).GetDataRow(e.rowHandle)
        If Not dataRow Is Nothing Then
            Dim position As IBTPosition = TryCast(dataRow("pos"), IBTPosition)
            e.tooltipText = ProTrader.Utilities.Format.FormatToolTip(position)
        End If
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.close.cancelled.positions")
        End Get
    End Property
    ''' <summary>
    ''' The picker cannot go past the current server time, and All pins the picker to that value.
    ''' Selecting index 1 picks On_ from the SetLanguage list; the change handler acts only when
    ''' mShown is set.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        SetLanguage()

        DateTimePicker.MaxDate = Main.Main.ptApplication.GetServerTime()

        LabelAcc.Visible = AccountSelector.Visible
        AdjustControlPositions()
        ComboBoxDate.SelectedIndex = 1

        MyBase.OnLoadCore()

    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()

        PTClosedPositionsGridView.Style = Main.Main.workspace.styles.grid
    End Sub

    ''' <summary>
    ''' Unsubscribes from the account so that its Update event no longer reaches this form, then
    ''' logs the collected benchmark statistics. The Finally block does this even when the cleanup
    ''' throws.
    ''' </summary>
    Private Sub PTFormClosedCancelledPositions_FormClosing(ByVal sender As Object,
                                                           ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If Not e.Cancel Then
            Try
                Cursor = Cursors.WaitCursor
                If Not mAccount Is Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

            Catch ex As Exception
                Cursor = Cursors.Default
                mMsgBox.LogErrorMsg(ex)
            Finally
                Cursor = Cursors.Default
                Models.Application.ApplicationModel.LogBenchmarkerStats("PTFormClosedCancelledPositions grid update", m_updateGridBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug, True)
                Models.Application.ApplicationModel.Logger.WriteToLog("PTFormClosedCancelledPositions_FormClosing_CleanUpDone", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Editing the date either re-filters the held positions locally or fetches again from the
    ''' server. For Before, the held list is re-filtered when the new date is not after the anchor;
    ''' for After, when it is not before the anchor. For example, with the anchor on the 10th and
    ''' Before selected, moving to the 8th calls createRows, while moving to the 12th calls
    ''' RefreshRows, which makes the 12th the new anchor. On_ always refetches.
    ''' </summary>
    Private Sub DateTimePicker_ValueChanged(ByVal sender As System.Object,
                                            ByVal e As System.EventArgs) Handles DateTimePicker.ValueChanged
        Try
            'all by date selection options except "All" has an associated date so the value of the date part should affect
            'the update rows selection

            EnableFilterUpdateControls(False)
            Cursor = Cursors.WaitCursor

            Dim dtValue As Date = DateTimePicker.Value
            'if the new value is smaller (before) or larger (after) than the previous anchor value then we can use the current grid to filter
            '  This only happens if the date change was done from the keyboard because the calendar choser uses valuechanged after the date was selected
            Select Case mByDateSelection
                Case dtSelections.Before
                    If dtValue <= mClosedPosAnchorDate Then
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Refreshing local closed positions for date selection {0} ({1} <= {2})", mByDateSelection, dtValue, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
                        createRows(False)
                    Else
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Retrieving closed positions from server for date selection {0} ({1} !<= {2})", mByDateSelection, dtValue, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
                        RefreshRows(False)
                    End If
                Case dtSelections.After
                    If dtValue >= mClosedPosAnchorDate Then
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Refreshing local closed positions for date selection {0} ({1} >= {2})", mByDateSelection, dtValue, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
                        createRows(False)
                    Else
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Retrieving closed positions from server for date selection {0} ({1} !>= {2})", mByDateSelection, dtValue, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
                        RefreshRows(False)
                    End If
                Case dtSelections.On_
                    'create the grid following the selected anchor
                    RefreshRows(False)
            End Select
        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Acts only after the form is shown. A cleared selection falls back to All without fetching,
    ''' while any chosen item sets the filter and starts a server refresh.
    ''' </summary>
    Private Sub ComboBoxDate_SelectedIndexChanged(ByVal sender As System.Object,
                                                 ByVal e As System.EventArgs) Handles ComboBoxDate.SelectedIndexChanged
        If mShown Then
            If ComboBoxDate.SelectedIndex < 0 Then
                SetDateSelection(dtSelections.All)
            Else
                Try
                    Dim itm As Models.PTListItem(Of dtSelections) = CType(ComboBoxDate.SelectedItem, Models.PTListItem(Of dtSelections))
                    SetDateSelection(itm.valueObject)
                    RefreshRows(False)
                Catch ex As Exception
                    Cursor = Cursors.Default
                    mMsgBox.ErrorMsg(ex)
                Finally
                    Cursor = Cursors.Default
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' All disables the picker and moves it to MaxDate, which is the server time set in OnLoadCore.
    ''' Changing the value can raise DateTimePicker_ValueChanged.
    ''' </summary>
    Private Sub SetDateSelection(ByVal selection As dtSelections)
        mByDateSelection = selection
        If mByDateSelection = dtSelections.All Then
            DateTimePicker.Enabled = False
            DateTimePicker.Value = DateTimePicker.MaxDate
        Else
            DateTimePicker.Enabled = True
        End If
    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateClosedPositionsGrid(True)
    End Sub

    ''' <summary>
    ''' Validates the chosen person when the account selector is visible. If no account is held or a
    ''' different one is selected, the Update subscription moves to that account and a fresh fetch
    ''' starts. Otherwise the current account is reloaded, and refreshing the grid on that path is
    ''' left to Account_OnUpdate, which is subscribed to mAccount.Update. Controls are re-enabled
    ''' directly only on a failed validation or an exception.
    ''' </summary>
    Private Sub UpdateClosedPositionsGrid(ByVal forceBestFit As Boolean)
        Try
            EnableFilterUpdateControls(False)
            Cursor = Cursors.WaitCursor
            Dim newAccount As IBTAccount = Nothing
            If AccountSelector.Visible Then
                'first validate the user name
                If Not AccountSelector.Validateperson(False) Then
                    EnableFilterUpdateControls(True)
                    Exit Sub
                End If
                ' The account is looked up again only if none is held yet or the selected person
                ' differs from the current account number.
                If mAccount Is Nothing OrElse
                    AccountSelector.Visible AndAlso mAccount.AccountNumber <> mAccountManager.SelectedPerson Then
                    newAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(mAccountManager.SelectedPerson)
                End If
            End If
            If Not newAccount Is Nothing Then
                If Not mAccount Is Nothing Then RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                mAccount = newAccount
                AddHandler mAccount.Update, AddressOf Account_OnUpdate
                RefreshRows(forceBestFit)
            Else
                mAccount.Reload()
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            EnableFilterUpdateControls(True)
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every update the subscribed account raises. Errors go only to the debug message
    ''' sink, so a failed refresh shows no dialog.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As accountUpdateEventArgs)
        Try
            RefreshRows(False)
        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormClosedCancelledPositions.AccountUpdate")
        End Try
    End Sub
    ''' <summary>
    ''' Starts a background fetch only while the form has a live handle and is not closing. The
    ''' anchor date is taken from the picker here, on the UI thread, before the worker reads it.
    ''' Controls stay disabled until createRows re-enables them in its Finally block.
    ''' </summary>
    Private Sub RefreshRows(ByVal forceBestFit As Boolean)
        If IsHandleCreated AndAlso Not IsDisposed And Not mClosing Then
            mClosedPosAnchorDate = DateTimePicker.Value

            'disable input
            EnableFilterUpdateControls(False)


            ' The Boolean is boxed into the work item's state object and unboxed with CBool in
            ' GetClosedPositions.
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf GetClosedPositions, forceBestFit)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. It maps the date filter to a report coverage, asks the account
    ''' for closed and cancelled positions at the anchor date, stores them in mPositions, and then
    ''' blocks on Invoke while createRows builds the rows on the UI thread.
    ''' </summary>
    Private Sub GetClosedPositions(ByVal state As Object)
        Try
            Dim forceBestFit As Boolean = CBool(state)
            Dim rptlimit As BridgeTraderReportCoverages
            Select Case mByDateSelection
                ' All and Before share the same coverage. Their results differ only through the
                ' local date filter in createRows.
                Case dtSelections.All, dtSelections.Before
                    rptlimit = BridgeTraderReportCoverages.CoverageForwardClosedAll
                Case dtSelections.After
                    rptlimit = BridgeTraderReportCoverages.CoverageForwardClosedNoTrade
                Case dtSelections.On_
                    rptlimit = BridgeTraderReportCoverages.CoverageForwardClosedToday
            End Select

            ' The benchmarker is threadsafe so this should be fine
            Using closedGridbm As EvtaTro.ProTrader.Model.Interfaces.IBenchmarkingSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, String.Format("closedpositions-{0}-{1}-{2}", mAccount.AccountNumber, rptlimit, mClosedPosAnchorDate))
                mPositions = mAccount.ClosedCancelledPositions(mClosedPosAnchorDate, rptlimit)
            End Using

            ' createRows touches the grid and the picker, so it is marshalled to the UI thread.
            Me.Invoke(New Action(Of Boolean)(AddressOf createRows), forceBestFit)
        Catch ex As Exception
            'This error does not have a message to user because it is part of a blocking update
            mMsgBox.LogErrorMsg("PTFormClosedCancelledPositions.GetClosedPositions", ex)
            ' If the fetch fails, nothing reaches createRows, so the controls are re-enabled here.
            ' The check keeps the Invoke inside EnableFilterUpdateControls from running on a form
            ' that has been torn down.
            If IsHandleCreated AndAlso Not IsDisposed Then
                EnableFilterUpdateControls(True)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' When a group execution includes the current account or the selected person, it triggers the
    ''' same path as the Update button. Only the first match counts.
    ''' </summary>
    Private Sub PTOrder_OnGroupExecuted(ByVal accountNumbers As System.Collections.ArrayList)
        For Each account As String In accountNumbers
            If account = mAccount.AccountNumber Or account = mAccountManager.SelectedPerson Then
                ButtonUpdate_Click(Me, Nothing)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the server time falls outside the chosen date window. For example, with
    ''' After and a picker date later than the server time, the comparison is below zero and the
    ''' result is True. All, and any exception, give False.
    ''' </summary>
    Private Function ServerTimeIsNotInSelectedRange() As Boolean
        Try
            Dim servertime As Date = Main.Main.ptApplication.GetServerTime
            Select Case mByDateSelection
                Case dtSelections.All
                    Return False
                Case dtSelections.After
                    Return ProTrader.Utilities.Conversion.CompareDates(servertime, DateTimePicker.Value) < 0
                Case dtSelections.Before
                    Return ProTrader.Utilities.Conversion.CompareDates(servertime, DateTimePicker.Value) >= 0
                Case dtSelections.On_
                    Return ProTrader.Utilities.Conversion.CompareDates(servertime, DateTimePicker.Value) <> 0
            End Select
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Saves and restores the combo index, because SetLanguage replaces the items, then rebuilds
    ''' rows with best fit so that the localized order type text is refreshed. A rebuild failure is
    ''' only logged, so the base language update still runs.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        'save selected index
        Dim iSelectedComboIndex As Integer = ComboBoxDate.SelectedIndex

        SetLanguage()

        'restore selected Index
        ComboBoxDate.SelectedIndex = iSelectedComboIndex

        Try
            createRows(True)

        Catch ex As Exception
            mMsgBox.LogErrorMsg("PTFormClosedCancelledPositions.UpdateLanguage createRows", ex)
        End Try

        MyBase.UpdateLanguage()

    End Sub


    'enables the controls on this form so halt/start
    Private Sub EnableFilterUpdateControls(ByVal bEnable As Boolean)
        ' GetClosedPositions can call this on a thread-pool thread, so the call is marshalled with a blocking
        ' Invoke. The picker stays disabled for All even when enabling.
        If Me.InvokeRequired Then
            Dim d As New dlgEnableFilter(AddressOf EnableFilterUpdateControls)
            Me.Invoke(d, New Object() {bEnable})
        Else
            ComboBoxDate.Enabled = bEnable
            DateTimePicker.Enabled = bEnable AndAlso mByDateSelection <> dtSelections.All

            ' The Update button is switched through the base form's helper instead of setting
            ' Enabled directly.
            EnableUpdateButton(ButtonUpdate, bEnable)
        End If
    End Sub

    Private Delegate Sub dlgEnableFilter(ByVal bEnable As Boolean)

    ''' <summary>
    ''' Clears the cancelled flag in the form's settings before closing the associated dock window,
    ''' and only when a FormSettings tag with a dock window is present.
    ''' </summary>
    Private Sub CloseDockWindow()
        If Not Me.Tag Is Nothing AndAlso TypeOf Me.Tag Is FormSettings Then
            If Not CType(Me.Tag, FormSettings).AssociatedDockWindow Is Nothing Then
                CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
                CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
                Models.Application.ApplicationModel.Logger.WriteToLog(Me.GetType.ToString & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form shows no live prices, so it reports no symbol as needing price updates and its
    ''' price update hook does nothing.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
    End Sub
End Class
End Namespace
