' Shows cash quotes for a date picked by the user instead of live prices. On load it stops the
' timer, limits the picker to the range from the first price date to the server time, and sizes
' the grid by hand under PanelTop. UpdateGrid then walks every grid row on the UI thread and
' fetches the historic price for that row's symbol at the picker date. It then fills the row or
' clears it. A button click, workspace load, symbol change or language change each trigger
' UpdateGrid. HasSymbolForUpdate answering False and an empty OnFormUpdatePriceCore leave pushed
' live prices unused.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports ProTrader.Controls
Imports ProTrader.Main

Namespace Forms
Public Class PTFormHistoricalCashQuote
    Inherits PTFormCashQuoteGrid

#Region "Private Member Variables"
#End Region

#Region "Public properties and methods"

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)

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
            Return mStrings.GetValue("title.historic.cash.quotes")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        ' The timer is off from load. If it is ever enabled, Timer_Tick switches it off again,
        ' runs one update and re-enables the button, so each tick acts once.
        Me.Timer.Enabled = False
        Me.ButtonUpdate.Text = mStrings.GetValue("button.update")
        Me.DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")
        Me.DateTimePicker.MinDate = ptApplication.DatePricesBegan
        ' MaxDate is the server time at load, so later moments cannot be picked until the form is
        ' loaded again. The value then starts at the newest allowed moment.
        Me.DateTimePicker.MaxDate = ptApplication.GetServerTime
        Me.DateTimePicker.Value = Me.DateTimePicker.MaxDate

        ' Docking is turned off so the grid can be placed below PanelTop by hand. Anchoring all
        ' four sides makes it follow resizes. For example, with a client height of 400, a panel at
        ' top 0 and a panel height of 60, the grid is 340 high and sits at top 60.
        Me.PTQuoteGrid.Dock = DockStyle.None
        Me.PTQuoteGrid.Width = Me.ClientSize.Width
        Me.PTQuoteGrid.Height = Me.ClientSize.Height - Me.PanelTop.Height
        Me.PTQuoteGrid.Top = Me.PanelTop.Top + Me.PanelTop.Height
        Me.PTQuoteGrid.Left = Me.PanelTop.Left
        Me.PTQuoteGrid.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Top

        Me.mIsHistoricalData = True
        Me.PTQuoteGridView.ContextMenuCreateAddRowItem()
        Me.PTQuoteGridView.ContextMenuCreateDeleteRowItem()

        ' Only a form opened outside a workspace gets a starting blank row. A workspace-loaded
        ' form is refreshed from OnWorkspaceLoad instead.
        If workspaceWindow Is Nothing Then
            Me.PTQuoteGridView.AddNewRow()
        End If

        MyBase.OnLoadCore()
    End Sub

    Public Overrides Sub OnWorkspaceLoad()
        MyBase.OnWorkspaceLoad()

        ' The grid is shown and refreshed only after the base class has restored the workspace
        ' state. Best fit is skipped here.
        Me.PTQuoteGrid.Visible = True
        UpdateGrid(False)
    End Sub


    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateGrid(False)
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Me.Timer.Enabled = False

        ButtonUpdate_Click(sender, e)

        Me.ButtonUpdate.Enabled = True
    End Sub

    Private Sub PtGrid_OnComboValueChanged(ByVal sender As Object, ByVal e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
        Try
            Cursor = Cursors.WaitCursor

            Dim Row As PTGridRow
            ' This row carries only the new symbol in the cross-rate column. ClearColumnData uses
            ' it to wipe the old prices before UpdateGrid refetches with best fit.
            Row = New PTGridRow
            Row.Item("col.cross.rate") = e.NewSymbol
            PTQuoteGridView.ClearColumnData(Row)
            UpdateGrid(True)
            NotifyWorkspaceChanged()
        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Exchange rates are taken at the picked date rather than the current time.
    ''' </summary>
    Protected Overrides Function GetExchangeRateDate() As Date
        Return DateTimePicker.Value
    End Function

    Public Overrides Sub UpdateLanguage()
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")

        ' Best fit is forced because translated text can change how wide the columns need to be.
        UpdateGrid(True)

        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Refetches every row at the picker date. The wait cursor is reset in Finally whether the loop
    ''' ends normally or fails.
    ''' </summary>
    Private Sub UpdateGrid(ByVal forceBestFit As Boolean)
        Try
            Cursor = Cursors.WaitCursor
            Dim rowIDX As Integer
            Dim SIC As String
            Dim CrossRate As String

            For rowIDX = 0 To PTQuoteGridView.DataRowCount - 1
                CrossRate = Me.PTQuoteGridView.GetRowCellDisplayText(rowIDX, "col.cross.rate")
                SIC = Models.Application.ApplicationModel.SymbolShortName(CrossRate)

                ' A row whose symbol has no short name, such as a blank new row, is skipped and
                ' keeps its contents.
                If Not (SIC = "") Then
                    Dim CompanyPrices As ICompanyPrices
                    CompanyPrices = ptApplication.GetHistoricPrice(SIC, Me.DateTimePicker.Value)
                    If CompanyPrices IsNot Nothing Then
                        UpdateRowsWithPrice(CompanyPrices)
                    Else
                        Dim Row As PTGridRow
                        Row = New PTGridRow
                        Row.Add("col.cross.rate", CrossRate)
                        PTQuoteGridView.ClearColumnData(Row)

                    End If
                End If
            Next rowIDX

            If forceBestFit Then
                PTQuoteGridView.BestFitColumns()
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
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
