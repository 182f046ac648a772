' Shows option quotes for a single symbol at a date picked by the user. On load it limits the
' picker to the range from the first price date to the server time. It also moves the grid and
' bottom panel into PanelCashAndOptions, turns trading off and marks the data as historic.
' UpdateGrid reads only the first grid row's symbol and queues GetHistoricPrice on the thread
' pool. That fetch hands its result back through BeginInvoke, either to ShowHistoricPrice, which
' fills the row, builds the expiry tabs and loads the option data, or to ShowHistoricPriceError.
' The wait cursor set by UpdateGrid is reset by those callbacks or by the early exits.
Imports FxBPricesInterfaces
Imports ProTrader.CommandConstants
Imports BridgeTraderInterfaces
Imports ProTrader.Controls
Imports ProTrader.Main

Namespace Forms
Public Class PTFormHistoricalOptionQuotes
    Inherits PTFormOptionQuotes

#Region "Private Member Variables"
#End Region

#Region "Public properties and methods"

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        Me.InitializeComponent()
    End Sub

#End Region

#Region "Private Properties and methods"

    Protected Overrides ReadOnly Property mIncludeDateInTimeColumn() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.historic.option.quotes")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        Me.ButtonUpdate.Text = mStrings.GetValue("button.update")
        Me.DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")
        Me.DateTimePicker.MinDate = ptApplication.DatePricesBegan
        Me.DateTimePicker.MaxDate = ptApplication.GetServerTime
        Me.DateTimePicker.Value = Me.DateTimePicker.MaxDate

        ' The controls are moved before Refresh so the first paint already shows the new layout.
        RepositionControls()

        Me.Refresh()

        ' Trading is turned off because these prices are historic.
        mTradingIsAllowed = False
        Me.mIsHistoricalData = True

        MyBase.OnLoadCore()
    End Sub

    Public Overrides Sub OnWorkspaceLoad()
        MyBase.OnWorkspaceLoad()

        Me.PTQuoteGrid.Visible = True
        UpdateGrid(False)
    End Sub


    ''' <summary>
    ''' Moves the grid and bottom panel into PanelCashAndOptions, which fills the area below
    ''' PanelTop. Bringing PanelBottom to the front makes WinForms dock it after the top-docked
    ''' grid, so Fill takes only the space left below the grid.
    ''' </summary>
    Private Sub RepositionControls()
        Me.PanelCashAndOptions.Controls.Add(Me.PTQuoteGrid)
        Me.PanelCashAndOptions.Controls.Add(Me.PanelBottom)

        Me.PanelTop.Dock = DockStyle.Top
        Me.PanelCashAndOptions.Dock = DockStyle.Fill

        Me.PTQuoteGrid.Dock = DockStyle.Top
        Me.PanelBottom.BringToFront()
        Me.PanelBottom.Dock = DockStyle.Fill

    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateGrid(False)
    End Sub

    Protected Overrides Function GetRequestedDate() As Date
        Return Me.DateTimePicker.Value
    End Function


    Private Sub PtGridProduct_OnComboValueChanged(ByVal sender As Object, ByVal e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
        Try
            Cursor = Cursors.WaitCursor
            ' The grid is cleared and the cached prices are dropped so nothing from the previous
            ' symbol stays on screen while the new fetch runs.
            ClearGrid()

            ' An index of -1 means no expiry tab is selected, so no tab is relabelled.
            If (Me.TabControlExpiries.SelectedTabPageIndex >= 0) Then
                Dim li As Models.Application.ExpiryDisplay
                li = GetSelectedListItem().valueObject
                Me.TabControlExpiries.TabPages(Me.TabControlExpiries.SelectedTabPageIndex).Text = li.detailString
            End If
            mCurrentPrice = Nothing
            mCurrentCompanyPrices = Nothing

            NotifyWorkspaceChanged()
            SetWindowTitle()
            UpdateGrid(True)

        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Protected Overrides Function GetExchangeRateDate() As Date
        Return Me.DateTimePicker.Value
    End Function

    Public Overrides Sub UpdateLanguage()
        Me.ButtonUpdate.Text = mStrings.GetValue("button.update")
        Me.DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")

        UpdateGrid(True)

        MyBase.UpdateLanguage()
    End Sub


    Private Sub UpdateGrid(ByVal forceBestFit As Boolean)
        Try

            Cursor = Cursors.WaitCursor
            ' With no rows, or an empty symbol in the first row, nothing is fetched. The cursor is
            ' reset here and focus goes to the grid for entry.
            If Me.PTQuoteGridView.DataRowCount = 0 OrElse (Me.PTQuoteGridView.GetRowCellValue(0, "col.cross.rate").ToString = "") Then
                Cursor = Cursors.Default
                Me.PTQuoteGrid.Focus()
                Exit Sub
            End If

            ' The fetch runs on a thread-pool thread. forceBestFit, the symbol and the date are read here
            ' and travel together as the state.
            Dim symbolShortName As String = Models.Application.ApplicationModel.SymbolShortName(Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate"))
            ' The array order {forceBestFit, symbol, date} must match indices 0, 1 and 2 as read
            ' in GetHistoricPrice.
            Threading.ThreadPool.QueueUserWorkItem(AddressOf GetHistoricPrice, New Object() {forceBestFit, symbolShortName, Me.DateTimePicker.Value})

        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread and touches no controls directly. Every result or error reaches
    ''' the UI thread through BeginInvoke.
    ''' </summary>
    Private Sub GetHistoricPrice(ByVal state As Object)
        Try
            Dim args As Object() = CType(state, Object())
            Dim forceBestFit As Boolean = CType(args(0), Boolean)

            Dim SIC As String
            Dim CompanyPrices As ICompanyPrices

            SIC = CType(args(1), String)

            CompanyPrices = ptApplication.GetHistoricPrice(SIC, CType(args(2), Date))

            ' The fetched prices, even Nothing, go to ShowHistoricPrice on the UI thread.
            Me.BeginInvoke(New Action(Of ICompanyPrices, Boolean)(AddressOf ShowHistoricPrice), CompanyPrices, forceBestFit)

        Catch ex As Exception
            ' BeginInvoke needs a live window handle, so an error is posted only while the form
            ' still has one and is not disposed.
            If IsHandleCreated AndAlso Not IsDisposed Then
                Me.BeginInvoke(New Action(Of Exception)(AddressOf ShowHistoricPriceError), ex)
            End If
        End Try

    End Sub

    Private Sub ShowHistoricPriceError(ByVal ex As Exception)
        Cursor = Cursors.Default
        mMsgBox.ErrorMsg(ex)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A Nothing result means no price exists for that date, so the grid is
    ''' cleared instead of filled.
    ''' </summary>
    Private Sub ShowHistoricPrice(ByVal CompanyPrices As ICompanyPrices, ByVal forceBestFit As Boolean)
        Try
            If CompanyPrices Is Nothing Then
                ClearGrid()
                Exit Sub
            End If

            UpdateRowsWithPrice(CompanyPrices)

            ' These fields are the ones the symbol-change handler resets. They are set before the
            ' tabs and option data are built.
            mCurrentPrice = CompanyPrices.Prices
            mCurrentCompanyPrices = CompanyPrices
            CreateTabPages(Nothing)
            UpdateData(mCurrentPrice.SymbolLongName, mCurrentCompanyPrices, False, forceBestFit)

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            ' Resets the wait cursor set in UpdateGrid. This also covers the early exit when the
            ' result is Nothing.
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Answers False for every symbol.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
    End Sub

#End Region

End Class
End Namespace
