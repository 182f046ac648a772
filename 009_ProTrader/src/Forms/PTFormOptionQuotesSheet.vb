' Shows option quotes for the symbol in the single-row quote grid inherited from the base form,
' laid out as a sheet of bid and ask prices by strike and expiry for either calls or puts.
' Choosing a symbol runs CreateExpiryLabels, which loads the symbol's expiries into m_expiries,
' picks a selected expiry and rebuilds the banded option grid through CreateOptionGridColumns,
' with one band per expiry. UpdateQuoteSheet then re-arms price handling and passes the current
' prices to the base class. BackgroundWork takes one pass, in which populatePriceTable matches
' each expiry's quotes against the selected expiry's strike list and UpdateOptionGrid merges the
' result into the grid. Clicking a band header, switching between calls and puts, a language
' change or a price configuration change all restart this path, and clicking a bid or ask cell
' opens an order form for that option.
Imports FxBPricesInterfaces
Imports ProTrader.PricesDataProvider
Imports PTJabber

Namespace Forms
Public Class PTFormOptionQuotesSheet
    Inherits PTFormCashQuoteExp

    ''' <summary>
    ''' Symbol prices from the last accepted price update. Title, populatePriceTable and
    ''' UpdateOptionGrid read them, and the grid update does nothing while this is Nothing.
    ''' </summary>
    Private mCurrentPrice As IPrices
    ''' <summary>
    ''' Company prices looked up again by mCurrentPrice's symbol. They supply the option quote
    ''' ranges and the expiry settings used for alerts.
    ''' </summary>
    Private mCurrentCompanyPrices As ICompanyPrices
    ''' <summary>
    ''' Number of expiries in m_expiries, and so of expiry bands. It stays -1 until
    ''' CreateExpiryLabels finds a list. Any value below 1 hides the option grid and makes
    ''' BackgroundWork try CreateExpiryLabels again.
    ''' </summary>
    Private mExpiryCount As Integer = -1
    ''' <summary>
    ''' Best-fit request carried from UpdateQuoteSheet to the next MergeData call, after which it is
    ''' cleared.
    ''' </summary>
    Private mForceBestFit As Boolean = False
    ''' <summary>
    ''' When false, clicks on bid or ask cells open no order form.
    ''' </summary>
    Protected mTradingIsAllowed As Boolean = True

    ''' <summary>
    ''' Set to true while UpdateOptionGrid runs and set back to false in its Finally.
    ''' </summary>
    Private mDontUpdatePrice As Boolean = False

    Private mFirstExpiry As Integer = 1

    ''' <summary>
    ''' State for the current selection. selectedExpiryIndex is a 1-based key of m_expiries. strikes
    ''' is the selected expiry's strike list, which defines the grid rows. atmRow is the zero-based
    ''' position of the first strike above the mid price, or -1 if there is none. strikeDecimals is
    ''' the strike precision written into every row. Setting strikes to Nothing makes
    ''' populatePriceTable rebuild the list and atmRow.
    ''' </summary>
    Private Structure expiryTabSelection
        Dim selectedExpiryIndex As Integer
        Dim strikes As List(Of Double)
        Dim atmRow As Integer
        Dim strikeDecimals As Integer
    End Structure

    ''' <summary>
    ''' Passes True as the base form's third argument. Creating the columns here hides the option
    ''' grid while no expiries are loaded. The row added to the quote grid is row 0, from which
    ''' every method reads the symbol.
    ''' </summary>
    Sub New(ByVal LoadedByWorkspace As Boolean,
            ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, True)

        InitializeComponent()

        CreateOptionGridColumns()

        PTQuoteGridView.AddNewRow()
        PTQuoteGridView.EnableHighlightTracking = False

        PTQuoteGrid.BestFitHeight()

        ' hide multilvl bands
        PTQuoteGridView.Bands("col.int.long.percentage").Visible = False
        PTQuoteGridView.Bands("col.int.long.base.currency").Visible = False
        PTQuoteGridView.Bands("col.int.short.percentage").Visible = False
        PTQuoteGridView.Bands("col.int.short.base.currency").Visible = False

        PTQuoteGrid.Dock = DockStyle.Top
        PanelBottom.Dock = DockStyle.Fill

        ' Price updates stay ignored until UpdateQuoteSheet re-arms them. The exception is a form
        ' restored by the workspace, which lets the first background update through.
        If LoadedByWorkspace Then
            ignorePriceUpdate = False
        End If
    End Sub

#Region " IWorkspaceControl Implementation "

    Protected Overrides ReadOnly Property CanAddRemoveRows() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.option.quotes.sheet")
        End Get
    End Property

#End Region 'IWorkspaceControl Implementation

#Region " Form overrides "

    Public Overrides ReadOnly Property Title() As String
        Get
            ' Appends the symbol name and the caption of the checked calls or puts button once
            ' both price objects are set. Any exception falls back to the plain default title.
            Try
                Dim retValue As String = DefaultTitle
                If (Not mCurrentPrice Is Nothing And Not mCurrentCompanyPrices Is Nothing) Then
                    retValue = retValue + " - " + mCurrentPrice.SymbolLongName + " "
                    If Me.RadioButtonCalls.Checked Then
                        retValue += RadioButtonCalls.Text
                    Else
                        retValue += RadioButtonPuts.Text
                    End If
                End If
                Return retValue
            Catch ex As Exception
                Return DefaultTitle
            End Try
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
        ' AutoCheck is off on both radio buttons, so RadioButtonCalls_Click alone decides which
        ' one is checked and can refuse the change while an update runs.
        RadioButtonCalls.AutoCheck = False
        RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")
        RadioButtonPuts.AutoCheck = False
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        MenuAddAlert.Text = mStrings.GetValue("menu.add.alert")

        AddAlertMenuItem(PtGridOptionView, AddressOf AlertItem_Click)

        PtGridOptionView.Style = Main.workspace.styles.grid

        ' Defaults to calls when neither button is checked.
        If Not RadioButtonCalls.Checked And Not RadioButtonPuts.Checked Then
            RadioButtonCalls.Checked = True
        End If
        ' Removed again in FormClosing.
        AddHandler PtGridOptionDE.VisibleChanged, AddressOf PtGridOptionDE_VisibleChanged
        MyBase.OnLoadCore()
    End Sub

    Private Sub PtGridOptionDE_VisibleChanged(sender As Object, e As EventArgs)
        ' Recenters on the at-the-money strike whenever the option grid becomes visible, because
        ' CenterAtTheMoneyRow does nothing while the grid is hidden.
        If PtGridOptionDE.Visible Then
            CenterAtTheMoneyRow()
        End If
    End Sub

    Private Sub PtGridOptionView_LinkCellClicked(sender As Object, e As Controls.LinkCellEventArgs) Handles PtGridOptionView.LinkCellClicked
        ' Trading must be allowed both by this form and for the current user.
        If Not mTradingIsAllowed OrElse Not Base.PTUser.currentUser.AllowOptionTrading Then
            Return
        End If

        Dim symbol As String = PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
        If String.IsNullOrEmpty(symbol) Then
            Return
        End If

        Dim opType As Models.PTOrderOperationType
        Dim priceType As PriceValueTypes
        ' The band name decides the side: a bid cell opens a sell order and an ask cell a buy
        ' order. The sellCall and buyCall types are used for puts as well, with the put or call
        ' choice passed separately as optionType. Any other column falls through to Margin.
        Dim fieldName = GetFieldNameForColumn(e.col)
        If fieldName = "col.bid" Then
            opType = Models.PTOrderOperationType.sellCall
            priceType = PriceValueTypes.BidPrice
        ElseIf fieldName = "col.ask" Then
            opType = Models.PTOrderOperationType.buyCall
            priceType = PriceValueTypes.AskPrice
        Else
            opType = Models.PTOrderOperationType.Margin
        End If

        ' The hidden oq-k column of the clicked cell's expiry band holds the quote object. No
        ' order form opens unless the price status for the clicked side is Valid.
        Dim expiryIx = GetExpiryForColumn(e.col)
        Dim opt As IOptionQuote = TryCast(PtGridOptionView.GetRowCellValue(e.rowHandle, String.Format("oq-{0}", expiryIx)), IOptionQuote)
        If opt Is Nothing OrElse Not opt.Status(priceType) = PriceDataStatus.Valid Then
            Return
        End If
        Dim optionType As fxbOptionType
        If RadioButtonCalls.Checked Then
            optionType = fxbOptionType.fxOptionCall
        Else
            optionType = fxbOptionType.fxOptionPut
        End If

        ' The strike is read back from the text of the row's strike cell. The expiry passed on is
        ' the tenor of the clicked column's band.
        Dim strike = Utilities.Conversion.StrToDouble(PtGridOptionView.GetRowCellValue(e.rowHandle, "col.strike").ToString())

        Dim form As Base.IOrderForm = Main.mainForm.GetOrderForm()
        form.InitializeForm(opType, Models.Application.ApplicationModel.SymbolShortName(symbol), 0, Nothing, optionType, strike, GetQuoteExpiry(expiryIx))
        form.DisplayForm()
    End Sub

    Private Sub PtGridOptionView_CustomDrawBandHeader(sender As Object, e As DevExpress.XtraGrid.Views.BandedGrid.BandHeaderCustomDrawEventArgs) Handles PtGridOptionView.CustomDrawBandHeader
        Dim expiryIx As Integer
        ' Only bands named by an integer are expiry bands. Each is restyled as selected or
        ' unselected and then painted by hand: a fill inset one pixel inside the bounds, then the
        ' caption. Handled is set so the grid skips its own drawing.
        If Integer.TryParse(e.Band.Name, expiryIx) Then
            SetBandHeaderStyle(e.Band, m_currentSelectedExpiryTab.selectedExpiryIndex, m_expiries(expiryIx))
            ' draw label background
            Using b = New SolidBrush(e.Band.AppearanceHeader.BackColor)
                Dim r = e.Bounds
                r.Inflate(-1, -1)
                e.Cache.FillRectangle(b, r)
                ' draw text
                Dim cr = e.Info.CaptionRect
                Using fb = New SolidBrush(e.Band.AppearanceHeader.ForeColor)
                    e.Appearance.DrawString(e.Cache, e.Band.Caption, cr, fb)
                End Using
                e.Handled = True
            End Using
        End If
    End Sub

    Private Sub PtGridOptionView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridOptionView.CustomDrawCell
        Dim fieldName As String = GetFieldNameForColumn(e.Column)
        ' Bolds and colours the two rows around the mid price. With atmRow 2, row handles 1 and 2
        ' match: the last strike below the mid and the first strike above it. This relies on the
        ' grid rows being in the same ascending strike order as the strike list.
        If (e.RowHandle + 1 = m_currentSelectedExpiryTab.atmRow Or e.RowHandle + 1 = m_currentSelectedExpiryTab.atmRow + 1) Then
            e.Appearance.Font = ProTrader.Controls.PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Bold)
            ' A bid or ask cell whose fore colour differs from the grid's normal row colour keeps
            ' it. So only uncoloured price cells, plus every other column, get the at-the-money
            ' colour.
            If (fieldName <> "col.bid" AndAlso fieldName <> "col.ask") OrElse (e.Appearance.ForeColor() = Main.workspace.styles.grid.fontRow.foreColor) Then
                e.Appearance.ForeColor = Main.workspace.styles.grid.ATMRowColor.ToColor()
            End If
        End If
        ' Strike cells are always bold.
        If (fieldName = "col.strike") Then
            e.Appearance.Font = ProTrader.Controls.PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Bold)
        End If
    End Sub

    ''' <summary>
    ''' Maps a bid or ask column to the tenor of its expiry band through m_expiries.
    ''' </summary>
    Private Function GetQuoteExpiry(ByVal col As DevExpress.XtraGrid.Columns.GridColumn) As String
        Return GetQuoteExpiry(GetExpiryForColumn(col))
    End Function

    Private Function GetQuoteExpiry(ByVal expiryIx As Integer) As String
        Return m_expiries(expiryIx).tenor
    End Function

    Private delegate Sub CreateExpiryLabelsDelegate()

    Private m_currentSelectedExpiryTab As expiryTabSelection

    ''' <summary>
    ''' Expiries of the current symbol, keyed 1 to mExpiryCount in list order. Key k matches band
    ''' name k, column oq-k, and the bid and ask columns 2k-1 and 2k.
    ''' </summary>
    Private m_expiries As New Dictionary(Of Integer, Models.Application.ExpiryDisplay)()

    ''' <summary>
    ''' Resets the selection and rebuilds m_expiries from the symbol's expiry list. A non-empty
    ''' Tenor selects the expiry with that tenor; an empty Tenor, or one not in the list, selects
    ''' expiry 1. It returns early with mExpiryCount at -1 when there is no symbol, short name or
    ''' list, and in that case the grid columns are not rebuilt.
    ''' </summary>
    Private Sub CreateExpiryLabels(Optional ByVal Tenor As String = "")

        m_currentSelectedExpiryTab.selectedExpiryIndex = -1
        m_currentSelectedExpiryTab.strikes = Nothing
        m_currentSelectedExpiryTab.atmRow = -1
        m_expiries.Clear()

        mExpiryCount = -1
        Dim symbol = PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
        If symbol = "" Then
            Return
        End If
        Dim smbl = Models.Application.ApplicationModel.SymbolShortName(symbol)
        If smbl Is Nothing Then
            Return
        End If

        Dim lst = Main.ptApplication.ExpiryList(smbl)
        If lst Is Nothing Then
            Return
        End If

        ' Keys start at 1. With four expiries, i ends at 5 and mExpiryCount becomes 4.
        Dim i As Integer = 1
        For Each li As Models.PTListItem(Of Models.Application.ExpiryDisplay) In lst
            Dim exp As Models.Application.ExpiryDisplay = li.valueObject
            m_expiries(i) = exp
            If Not String.IsNullOrEmpty(Tenor) Then
                If exp.tenor = Tenor Then
                    m_currentSelectedExpiryTab.selectedExpiryIndex = i
                End If
            ElseIf m_currentSelectedExpiryTab.selectedExpiryIndex < 1 Then
                m_currentSelectedExpiryTab.selectedExpiryIndex = i
            End If
            ' This is set for the first expiry and for the selected one, so after the loop it
            ' holds the decimals for the selected expiry, or the first when none matched.
            If i = 1 OrElse i = m_currentSelectedExpiryTab.selectedExpiryIndex Then
                m_currentSelectedExpiryTab.strikeDecimals = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(symbol, exp.expiryDate)
            End If
            i += 1
        Next

        If m_currentSelectedExpiryTab.selectedExpiryIndex < 1 Then
            m_currentSelectedExpiryTab.selectedExpiryIndex = 1
        End If
        mExpiryCount = (i - 1)
        ' Rebuilds the bands so there is one per expiry just loaded.
        CreateOptionGridColumns()
    End Sub

    ''' <summary>
    ''' Gets the selected expiry's tenor, or "" when none is selected. Setting it reloads the
    ''' expiries and selects by tenor, but starts no price refresh.
    ''' </summary>
    Public Property selectedExpiry As String
        Get
            Dim expiry As Models.Application.ExpiryDisplay = Nothing
            If m_expiries.TryGetValue(m_currentSelectedExpiryTab.selectedExpiryIndex, expiry) Then
                Return If(expiry?.tenor, "")
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            CreateExpiryLabels(value)
        End Set
    End Property

    ''' <summary>
    ''' Switches the selected band. Clearing strikes makes the next populatePriceTable take its rows
    ''' from the new expiry. Every header is restyled, and centering on the at-the-money row is
    ''' requested for after the refresh that UpdateQuoteSheet starts.
    ''' </summary>
    Private Sub SelectExpiry(ByVal selectedExpiryIx As Integer)
        m_currentSelectedExpiryTab.selectedExpiryIndex = selectedExpiryIx
        m_currentSelectedExpiryTab.strikes = Nothing
        For Each kv In m_expiries
            SetBandHeaderStyle(kv.Key, selectedExpiryIx, kv.Value)
        Next
        mCenterATMRows = True
        UpdateQuoteSheet(False)
    End Sub

    Private Sub SetBandHeaderStyle(ByVal expiryIx As Integer, ByVal selectedExpiryIx As Integer, ByVal expiry As Models.Application.ExpiryDisplay)
        SetBandHeaderStyle(PtGridOptionView.Bands(expiryIx), selectedExpiryIx, expiry)
    End Sub

    ''' <summary>
    ''' Compares the band index with the expiry index, which assumes expiry k's band sits at index
    ''' k. The selected band shows shortTitle in the selected-tab style, and the others show
    ''' unselectedDisplay. The font is then reset to 8.25 points, keeping the family and style from
    ''' the tab style.
    ''' </summary>
    Private Shared Sub SetBandHeaderStyle(ByVal bnd As DevExpress.XtraGrid.Views.BandedGrid.GridBand, ByVal selectedExpiryIx As Integer, ByVal expiry As Models.Application.ExpiryDisplay)
        If bnd.Index = selectedExpiryIx Then
            bnd.AppearanceHeader.BackColor = Main.workspace.styles.tabStyle.backColorSelectedTab.ToColor()
            bnd.AppearanceHeader.Font = Main.workspace.styles.tabStyle.fontSelectedTab.ToFont()
            bnd.AppearanceHeader.ForeColor = Main.workspace.styles.tabStyle.fontSelectedTab.foreColor.ToColor()
            bnd.Caption = expiry.shortTitle
        Else
            bnd.AppearanceHeader.BackColor = Main.workspace.styles.tabStyle.backColorUnselectedTab.ToColor()
            bnd.AppearanceHeader.Font = Main.workspace.styles.tabStyle.fontUnselectedTab.ToFont()
            bnd.AppearanceHeader.ForeColor = Main.workspace.styles.tabStyle.fontUnselectedTab.foreColor.ToColor()
            bnd.Caption = expiry.unselectedDisplay
        End If
        bnd.AppearanceHeader.Font = New Font(bnd.AppearanceHeader.Font.FontFamily, 8.25F, bnd.AppearanceHeader.Font.Style)
    End Sub

    ''' <summary>
    ''' A new symbol reloads the expiries with the first one selected and refreshes with best fit.
    ''' </summary>
    Private Overloads Sub PTQuoteGridView_SymbolComboValueChanged(ByVal sender As Object, ByVal e As Controls.PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
        CreateExpiryLabels("")
        UpdateQuoteSheet(True)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, re-invoking itself when called from another thread, and builds
    ''' nothing until mStrings is set. It clears the grid. With at least one expiry it creates
    ''' hidden symbol and precision columns and the strike column. For each expiry k it adds a
    ''' hidden quote column oq-k plus link columns named 2k-1 (bid) and 2k (ask).
    ''' </summary>
    Private Sub CreateOptionGridColumns()
        If mStrings Is Nothing Then
            Return
        End If
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf CreateOptionGridColumns))
            Return
        End If

        PtGridOptionView.DataClear(True)

        If mExpiryCount < 1 Then
            PtGridOptionDE.Visible = False
            Return
        End If

        PtGridOptionDE.Visible = True
        PtGridOptionView.CreateDataColumn("col.cross.rate", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.NotShownInGrid, ProTrader.Controls.ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridOptionView.CreateDataColumn("strike_precision", GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.NotShownInGrid, ProTrader.Controls.ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridOptionView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.StrikePriceString, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, Nothing)

        For k As Integer = 1 To mExpiryCount
            ' The two-element array pairs expiry k with a field name. GetExpiryForColumn and
            ' GetFieldNameForColumn later read these back from the names of the column's parent
            ' band and its own band. For k = 3, the bid column is "5" and the ask column is "6".
            PtGridOptionView.CreateDataColumn(String.Format("oq-{0}", k), GetType(Object), New String() {k, "oq"}, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.NotShownInGrid, ProTrader.Controls.ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PtGridOptionView.CreateDataColumn(CStr(2 * k - 1), GetType(Decimal), New String() {k, "col.bid"}, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Link, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 2 * k - 1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.bid", 21)
            PtGridOptionView.CreateDataColumn(CStr(2 * k), GetType(Decimal), New String() {k, "col.ask"}, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Link, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 2 * k, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.offer", 3)
        Next

        ' The strike band is pinned to the left, and rows are kept sorted by ascending strike, the
        ' order that CustomDrawCell's row handles rely on.
        PtGridOptionView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
        PtGridOptionView.Bands("col.strike").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
        PtGridOptionView.SetSort("col.strike", DevExpress.Data.ColumnSortOrder.Ascending)
    End Sub

    Private Sub UpdateExpiryNames()
        SetWindowTitle()
    End Sub

    Private isWindowVisible As Boolean = True
    Private ignorePriceUpdate As Boolean = True
    ''' <summary>
    ''' Refreshes the sheet from a price update. It skips a hidden form unless best fit was
    ''' requested, and skips everything while ignorePriceUpdate is set. A completed pass sets that
    ''' flag again, so each UpdateQuoteSheet call yields one refresh. The outer Finally re-enables
    ''' the update button on every exit, including the early returns.
    ''' </summary>
    Protected Overrides Sub BackgroundWork(ByVal symbol As String, ByRef companyPrice As ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)

        Try
            If Not forceBestFit AndAlso Not Me.Visible() Then
                Return
            End If

            If ignorePriceUpdate Then
                Return
            End If

            ' The base class updates the quote grid first. The option part then needs a symbol in
            ' row 0, and loads expiries if none are loaded yet.
            If CanContinuePriceUpdate() Then MyBase.BackgroundWork(symbol, companyPrice, ClearBeforeMerge, forceBestFit)
            If PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate") = "" Then
                Return
            End If
            If mExpiryCount < 1 Then
                CreateExpiryLabels("")
            End If

            Try
                Dim currentSymbol As String = PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
                If String.IsNullOrEmpty(currentSymbol) Then
                    Return
                End If

                ' With no price passed in, the current price for the symbol is fetched. A passed
                ' price for a different symbol is dropped, so updates for a previous symbol do not
                ' reach the sheet.
                If companyPrice Is Nothing Then
                    companyPrice = Main.ptApplication.GetCurrentPrice(currentSymbol)
                    If companyPrice Is Nothing Then
                        Return
                    End If
                ElseIf Not currentSymbol = companyPrice.Prices.SymbolLongName Then
                    Return
                End If

                ' Each stage checks CanContinuePriceUpdate again, so a pass can stop between
                ' taking the prices, filling the grid and renaming the title.
                If CanContinuePriceUpdate() Then
                    mCurrentPrice = companyPrice.Prices
                    mCurrentCompanyPrices = Main.ptApplication.GetCurrentPrice(mCurrentPrice.Symbol)
                End If

                If CanContinuePriceUpdate() Then
                    ButtonUpdate.SetEnabledThreaded(False)
                    populatePriceTable()
                    UpdateOptionGrid()
                End If

                If CanContinuePriceUpdate() Then UpdateExpiryNames()

                If forceBestFit Then
                    PTQuoteGridView.BestFitColumns(True)
                    PtGridOptionView.BestFitColumns()
                End If
                ' Blocks further updates until the next UpdateQuoteSheet call. Exceptions in this
                ' block are only logged, and only while the application runs and the form is not
                ' closing.
                ignorePriceUpdate = True
            Catch ex As Exception
                If mApplication.running And Not mClosing Then
                    mMsgBox.LogErrorMsg(ex)
                End If
            End Try
        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        Finally
            ButtonUpdate.SetEnabledThreaded(True)
        End Try
    End Sub

    Protected Overrides Sub PostBackgroundWork(ByVal symbol As String, ByRef companyPrices As ICompanyPrices)
        ' For any expiry after the first, scrolls the grid horizontally so that the selected
        ' band's ask column is shown.
        If m_currentSelectedExpiryTab.selectedExpiryIndex > 1 Then
            Dim selectedExpiry = PtGridOptionView.Bands(m_currentSelectedExpiryTab.selectedExpiryIndex)
            PtGridOptionView.MakeColumnVisible(selectedExpiry.Children("col.ask").Columns.Item(0))
        End If
    End Sub

    ''' <summary>
    ''' Quotes keyed by 1-based strike row, then by 0-based expiry index (key k-1 for expiry k). A
    ''' missing quote is stored as Nothing. The table is rebuilt from scratch on each
    ''' populatePriceTable call.
    ''' </summary>
    Private m_priceTable As Dictionary(Of Integer, Dictionary(Of Integer, IOptionQuote))

    ''' <summary>
    ''' Builds m_priceTable for the checked option type. When strikes is Nothing, the selected
    ''' expiry's quote range defines the row strikes and atmRow. Each expiry's range is then matched
    ''' against those strikes by equal strike value.
    ''' </summary>
    Private Sub populatePriceTable()
        m_priceTable = New Dictionary(Of Integer, Dictionary(Of Integer, IOptionQuote))
        Dim opType As fxbOptionType
        If RadioButtonCalls.Checked Then
            opType = fxbOptionType.fxOptionCall
        Else
            opType = fxbOptionType.fxOptionPut
        End If
        If m_currentSelectedExpiryTab.strikes Is Nothing Then
            m_currentSelectedExpiryTab.strikes = New List(Of Double)()

            If m_currentSelectedExpiryTab.selectedExpiryIndex > 0 Then
                m_currentSelectedExpiryTab.atmRow = -1
                ' Worked case: a bid of 1.1000 and an ask of 1.1010 give a mid of 1.1005. With
                ' strikes 1.09, 1.10 and 1.11, the first strike above the mid is 1.11 at position
                ' 2, so atmRow is 2. With no strike above the mid, atmRow stays -1.
                Dim atmValue = (mCurrentPrice.PriceData(PriceValueTypes.BidPrice) + mCurrentPrice.PriceData(PriceValueTypes.AskPrice)) / 2

                Dim exp = m_expiries(m_currentSelectedExpiryTab.selectedExpiryIndex)
                Dim quoteRange As IOptionQuoteRange
                If opType = fxbOptionType.fxOptionCall Then
                    quoteRange = CurrentOptionQuoteRange(fxbOptionType.fxOptionCall, exp.tenor, mCurrentCompanyPrices)
                Else
                    quoteRange = CurrentOptionQuoteRange(fxbOptionType.fxOptionPut, exp.tenor, mCurrentCompanyPrices)
                End If
                Dim iL As Integer = 0
                ' Quote ranges are indexed from 1.
                For jj As Integer = 1 To quoteRange.Count()
                    Dim strikeValue = quoteRange.Item(jj).StrikePrice
                    If m_currentSelectedExpiryTab.atmRow = -1 And strikeValue > atmValue Then
                        m_currentSelectedExpiryTab.atmRow = iL
                    End If
                    m_currentSelectedExpiryTab.strikes.Add(strikeValue)
                    iL += 1
                Next
            End If
        End If

        For jj = 1 To mExpiryCount
            Dim exp = m_expiries(jj)
            ' prepare records
            Dim quoteRange As IOptionQuoteRange
            If opType = fxbOptionType.fxOptionCall Then
                quoteRange = CurrentOptionQuoteRange(fxbOptionType.fxOptionCall, exp.tenor, mCurrentCompanyPrices)
            Else
                quoteRange = CurrentOptionQuoteRange(fxbOptionType.fxOptionPut, exp.tenor, mCurrentCompanyPrices)
            End If

            Dim quoteRangeMinIndex = 1
            ' Both lists are walked upward. quoteRangeMinIndex keeps the last quote below the
            ' current strike, so the search for the next strike resumes there instead of at 1.
            ' This assumes each range is in ascending strike order. A strike with no exact match
            ' in an expiry gets Nothing for that expiry.
            For iL As Integer = 1 To m_currentSelectedExpiryTab.strikes.Count
                Dim colValue As Dictionary(Of Integer, IOptionQuote) = Nothing
                SyncLock CType(m_priceTable, ICollection).SyncRoot
                    If Not m_priceTable.TryGetValue(iL, colValue) Then
                        colValue = New Dictionary(Of Integer, IOptionQuote)()
                        m_priceTable(iL) = colValue
                    End If
                End SyncLock

                Dim strikeValue As Double = m_currentSelectedExpiryTab.strikes(iL - 1)

                ' linear range search
                Dim quoteValue As IOptionQuote = Nothing
                For jj2 As Integer = quoteRangeMinIndex To quoteRange.Count
                    Dim quoteStrikeValue = quoteRange.Item(jj2).StrikePrice
                    If quoteStrikeValue < strikeValue Then
                        quoteRangeMinIndex = jj2
                    ElseIf quoteStrikeValue = strikeValue Then
                        quoteValue = quoteRange.Item(jj2)
                        Exit For
                    Else
                        Exit For
                    End If
                Next

                If Not quoteValue Is Nothing Then
                    CType(quoteValue, FxBPrices.COptionQuote).NoDataBehavior = FxBPricesInterfaces.NoDataHandlingMode.ALWAYS
                End If

                ' Add meets no duplicate key here, because the table is new on each call and each
                ' pair of strike and expiry is visited once.
                colValue.Add(jj - 1, quoteValue)
            Next
        Next
    End Sub

    ''' <summary>
    ''' 1 while UpdateOptionGrid runs, 0 otherwise. It is swapped with Interlocked, so an
    ''' overlapping call skips the update instead of waiting for it.
    ''' </summary>
    Private gridUpdateSyncPrimitive As Integer = 0

    ''' <summary>
    ''' Merges m_priceTable into the option grid. Does nothing when the form is disabled or another
    ''' update is running, and returns before touching the grid until both price objects are set.
    ''' Centering on the at-the-money row runs after the gate is released, and only when requested.
    ''' </summary>
    Private Sub UpdateOptionGrid()
        If Not Me.Enabled Then
            Return
        End If

        mDontUpdatePrice = True
        If Threading.Interlocked.Exchange(gridUpdateSyncPrimitive, 1) = 0 Then

            Try
                If mCurrentPrice Is Nothing Or mCurrentCompanyPrices Is Nothing Then
                    Return
                End If

                ' Every row already in the grid is entered by strike with no data, so rows whose
                ' strike is not in the new list are still passed to MergeData. Strikes that are in
                ' the list replace their entry with a match row and a data row.
                Dim colMatchMap As Dictionary(Of Double, Controls.PTGridDEView.bulkMatchUpdateData) = New Dictionary(Of Double, Controls.PTGridDEView.bulkMatchUpdateData)()

                For iRow As Integer = 0 To PtGridOptionView.DataRowCount() - 1
                    Dim rowMatchData As Double = Utilities.Conversion.StrToDouble(PtGridOptionView.GetRowCellValue(iRow, "col.strike").ToString())
                    Dim rowMatch As Controls.PTGridRow = New Controls.PTGridRow()
                    rowMatch.Item("col.strike") = rowMatchData
                    colMatchMap.Item(rowMatchData) = New Controls.PTGridDEView.bulkMatchUpdateData(rowMatch, Nothing, False)
                Next

                ' populate columns
                ' populate grid
                For iL As Integer = 1 To m_currentSelectedExpiryTab.strikes.Count()
                    Dim colValue As Dictionary(Of Integer, IOptionQuote) = Nothing
                    SyncLock CType(m_priceTable, ICollection).SyncRoot
                        m_priceTable.TryGetValue(iL, colValue)
                    End SyncLock

                    If Not colValue Is Nothing Then
                        Dim rowGroupMatch As Controls.PTGridRow = New Controls.PTGridRow()
                        rowGroupMatch.Item("col.strike") = m_currentSelectedExpiryTab.strikes.Item(iL - 1)

                        Dim rowGroupData As Controls.PTGridRow = New Controls.PTGridRow()
                        rowGroupData.Item("col.cross.rate") = mCurrentPrice.SymbolLongName

                        For Each quoteAmountKVP In colValue
                            rowGroupData.Item("strike_precision") = m_currentSelectedExpiryTab.strikeDecimals

                            ' The quote for expiry Key+1 goes to column oq-(Key+1), which
                            ' LinkCellClicked and the tooltip read back.
                            rowGroupData.Item(String.Format("oq-{0}", quoteAmountKVP.Key + 1)) = quoteAmountKVP.Value
                            Dim askData As Double? = Nothing
                            Dim bidData As Double? = Nothing
                            Try
                                If Not quoteAmountKVP.Value Is Nothing Then
                                    Try
                                        ' askData holds the bid price and bidData holds the ask
                                        ' price. A price of Double.MinValue, or a status other
                                        ' than Valid, leaves the cell empty.
                                        askData = quoteAmountKVP.Value.PriceData(PriceValueTypes.BidPrice)
                                        If askData = Double.MinValue OrElse quoteAmountKVP.Value.Status(PriceValueTypes.BidPrice) <> PriceDataStatus.Valid Then
                                            askData = Nothing
                                        End If

                                        bidData = quoteAmountKVP.Value.PriceData(PriceValueTypes.AskPrice)
                                        If bidData = Double.MinValue OrElse quoteAmountKVP.Value.Status(PriceValueTypes.AskPrice) <> PriceDataStatus.Valid Then
                                            bidData = Nothing
                                        End If
                                    Finally
                                        ' Price exceptions are logged in Finally, so they are
                                        ' written even when reading a price throws.
                                        LogPricingError(quoteAmountKVP.Value, PriceValueTypes.BidPrice, "PTFormOptionQuoteSheet.UpdateOptionGrid")
                                        LogPricingError(quoteAmountKVP.Value, PriceValueTypes.AskPrice, "PTFormOptionQuoteSheet.UpdateOptionGrid")
                                    End Try
                                End If
                            Catch ex As Exception
                            End Try
                            ' Key is the expiry index minus one, so 2*Key+1 is that expiry's bid
                            ' column and 2*Key+2 its ask column. For Key 2 (expiry 3) these are 5
                            ' and 6, and column 5 gets the bid price.
                            Dim k = (2 * quoteAmountKVP.Key + 1)
                            If Not askData.HasValue() Then
                                rowGroupData(k) = Nothing
                            Else
                                rowGroupData(k) = askData.GetValueOrDefault()
                            End If
                            k = (2 * quoteAmountKVP.Key + 2)
                            If Not bidData.HasValue() Then
                                rowGroupData(k) = Nothing
                            Else
                                rowGroupData(k) = bidData.GetValueOrDefault()
                            End If
                        Next

                        colMatchMap(m_currentSelectedExpiryTab.strikes(iL - 1)) = New Controls.PTGridDEView.bulkMatchUpdateData(rowGroupMatch, rowGroupData, rowGroupMatch)
                    End If
                Next
                PtGridOptionView.MergeData(colMatchMap.Values.ToList(), mForceBestFit)
                mForceBestFit = False
            Catch ex As Exception
                If mApplication.running And Not mClosing Then
                    mMsgBox.LogErrorMsg(ex)
                End If
            Finally
                ' Released in Finally, which also covers the early return when prices are missing.
                Threading.Interlocked.Exchange(gridUpdateSyncPrimitive, 0)
                mDontUpdatePrice = False
            End Try

            If mCenterATMRows Then
                CenterAtTheMoneyRow()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the quote's stored price exception for the given side to the log, with symbol,
    ''' strike, expiry and option type. Writes nothing when there is no exception.
    ''' </summary>
    Private Shared Sub LogPricingError(ByVal opt As IOptionQuote, ByVal priceType As PriceValueTypes, ByVal prefix As String)
        Dim ex = CType(opt, FxBPrices.COptionQuote).PriceException(priceType)
        If Not ex Is Nothing Then
            Models.Application.ApplicationModel.Logger.WriteToLog($"[{prefix}] Error retrieving {priceType.ToString().ToLower()} data for {opt.SymbolLongName} {opt.StrikePrice} {opt.ExpirationDate} {opt.OptionType.ToString().ToLower()} option: {ex.Message}", Global.EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End If
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PtGridOptionView.Style = Main.workspace.styles.grid
    End Sub

    ''' <summary>
    ''' Shared by both radio buttons through RadioButtonPuts_Click. Ignored while the form is
    ''' closing or while a running update has disabled the update button. Otherwise it checks only
    ''' the clicked button, refreshes for the new option type and marks the workspace as changed.
    ''' strikes is not cleared here, so the rows keep the current strike list.
    ''' </summary>
    Private Sub RadioButtonCalls_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCalls.Click
        Try
            If mClosing Or Not ButtonUpdate.Enabled Then
                Return
            End If
            Me.Cursor = Cursors.WaitCursor

            RadioButtonCalls.Checked = False
            RadioButtonPuts.Checked = False
            CType(sender, RadioButton).Checked = True
            UpdateQuoteSheet(False)
            NotifyWorkspaceChanged()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub RadioButtonPuts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonPuts.Click
        RadioButtonCalls_Click(sender, e)
    End Sub


    ''' <summary>
    ''' Scrolls so the at-the-money row sits near the middle. With atmRow 20 and 11 visible rows,
    ''' showUp is 10 and the top row becomes 15. The top row is never set below 1. Does nothing
    ''' while the grid is hidden or when atmRow is 0 or -1, and clears the centering request once
    ''' done.
    ''' </summary>
    Private Sub CenterAtTheMoneyRow()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf CenterAtTheMoneyRow))
        Else
            If Not PtGridOptionDE.Visible Or m_currentSelectedExpiryTab.atmRow <= 0 Then
                Return
            End If

            Dim showUp = PtGridOptionDE.VisibleRowsCount() - 1

            Dim r = Math.Max(1, CInt(m_currentSelectedExpiryTab.atmRow - showUp / 2))
            PtGridOptionView.TopRowIndex = r
            mCenterATMRows = False
        End If
    End Sub

    ''' <summary>
    ''' A click on a top-level expiry band header selects that expiry. Clicks are ignored while an
    ''' update runs.
    ''' </summary>
    Private Sub PtGridOptionView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PtGridOptionView.MouseDown
        Try
            Dim info = CType(sender, Controls.PTGridDEBandedGridViewBase).CalcHitInfo(e.Location)
            If info.HitTest = 100 AndAlso info.InBandPanel AndAlso
               info.Band.BandLevel = 0 AndAlso info.Band.Name <> "col.strike" Then

                If Not ButtonUpdate.Enabled Then
                    Return
                End If
                Dim expiry As Integer
                Integer.TryParse(info.Band?.Name, expiry)
                SelectExpiry(expiry)
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the expiry's selectedDisplay as the tooltip when hovering over an expiry header. Other
    ''' band areas clear the tooltip.
    ''' </summary>
    Private Sub PtGridOptionView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PtGridOptionView.MouseMove
        Dim info = CType(sender, Controls.PTGridDEBandedGridViewBase).CalcHitInfo(e.Location)
        If info.InBandPanel Then
            Dim expiry As Integer
            If Integer.TryParse(info.Band?.Name, expiry) Then
                Dim exp = m_expiries(expiry)
                PtGridOptionDE.SetToolTip(exp.selectedDisplay)
            Else
                PtGridOptionDE.SetToolTip(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bid cells get the sell view and ask cells the buy view of the option tooltip, using the
    ''' symbol's decimal places. Tooltip errors are only logged.
    ''' </summary>
    Private Sub PtGridOptionView_HoverRowCell(ByVal sender As Object, ByVal e As Controls.PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PtGridOptionView.HoverRowCell
        Try
            Dim col = CType(e.Column, DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn)
            Dim fieldName = GetFieldNameForColumn(col)
            If fieldName = "col.bid" OrElse fieldName = "col.ask" Then
                'Get the full options details in the popup tooltip
                Dim bidAskKind As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy
                If fieldName = "col.bid" Then
                    bidAskKind = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Sell
                End If

                Dim expiryIx = GetExpiryForColumn(col)
                Dim opt As IOptionQuote = TryCast(PtGridOptionView.GetRowCellValue(e.rowHandle, String.Format("oq-{0}", expiryIx)), IOptionQuote)
                If Not opt Is Nothing Then
                    Dim decimalPlaces = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(mCurrentCompanyPrices.Prices.Symbol)
                    e.tooltipText = Models.Application.ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(opt, bidAskKind, decimalPlaces)
                End If
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.Logger.WriteToLog($"Error creating tooltip {ex.Message}", Global.EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    Private Shared Function GetExpiryForColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Return GetExpiryForColumn(TryCast(column, DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn))
    End Function

    ''' <summary>
    ''' Reads the expiry index from the name of the column's parent band. A Nothing column gives 0,
    ''' which is not a key of m_expiries.
    ''' </summary>
    Private Shared Function GetExpiryForColumn(ByVal column As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn) As Integer
        Dim bandName As String = column?.OwnerBand.ParentBand.Name
        If bandName Is Nothing Then
            bandName = "0"
        End If
        Return CInt(bandName)
    End Function

    Private Shared Function GetFieldNameForColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As String
        Return GetFieldNameForColumn(TryCast(column, DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn))
    End Function

    ''' <summary>
    ''' The field name is the name of the band that owns the column, such as col.bid or col.ask.
    ''' </summary>
    Private Shared Function GetFieldNameForColumn(ByVal column As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn) As String
        If column Is Nothing Then
            Return Nothing
        End If
        Return column.OwnerBand.Name
    End Function

    ''' <summary>
    ''' Returns server time, not local time, and can be overridden by subclasses.
    ''' </summary>
    Protected Overridable Function GetRequestedDate() As DateTime
        Return mApplication.GetServerTime()
    End Function

    ''' <summary>
    ''' Rebuilds the expiry captions in the new language. It keeps the selected index, reloads the
    ''' expiries with the first one selected, then restores the index through SelectExpiry, which
    ''' also starts a refresh.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Dim selectedExpiry = m_currentSelectedExpiryTab.selectedExpiryIndex
        ignorePriceUpdate = False
        CreateExpiryLabels()
        SelectExpiry(selectedExpiry)
        RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
        RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        MenuAddAlert.Text = mStrings.GetValue("menu.add.alert")
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Fills a new price alert from the row under the option grid's context menu. Alerts raised
    ''' from other menus are left alone, as are alerts with no row under the menu
    ''' (Integer.MinValue). The focused column decides buy (ask) or sell. The expiry date comes from
    ''' the quote settings for the column's tenor at server time.
    ''' </summary>
    Private Sub PTFormOptionQuotesSheet_OnBeforeAddAlert(ByVal sender As Object, ByRef alert As Base.PTPriceAlert) Handles Me.OnBeforeAddAlert
        Dim menu = CType(sender, ToolStripMenuItem)
        If Not (PtGridOptionView.ContextMenu.Equals(menu.GetCurrentParent())) Then
            Return
        End If
        Dim myRowHandle As Integer = PtGridOptionView.MenuShownForRowHandle
        If myRowHandle = Integer.MinValue Then
            Return
        End If

        Dim col = PtGridOptionView.FocusedColumn
        Dim isBuy As Boolean = (GetFieldNameForColumn(col) = "col.ask")
        Dim strike As Double = PtGridOptionView.GetRowCellValue(myRowHandle, "col.strike")
        Dim price As Double = Utilities.Conversion.StrToDouble(PtGridOptionView.GetRowCellValue(myRowHandle, col).ToString())
        With alert
            .productLongName = TryCast(PTQuoteGridView.GetRowCellValue(0, "col.cross.rate"), String)
            .productShortName = Models.Application.ApplicationModel.SymbolShortName(.productLongName)
            .isCash = False
            .isPut = Me.RadioButtonPuts.Checked
            .strike = strike
            .isBuy = isBuy
            .price = price
            If Not mCurrentCompanyPrices Is Nothing Then
                .expiry = mCurrentCompanyPrices.Settings.PricesSettings(GetQuoteExpiry(col), Main.ptApplication.bridgeTrader.ServerDateTime()).ExpirationDate
            End If
        End With
    End Sub

    ''' <summary>
    ''' Pairs with the AddHandler call in OnLoadCore.
    ''' </summary>
    Private Sub PTFormOptionQuotesSheet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RemoveHandler PtGridOptionDE.VisibleChanged, AddressOf PtGridOptionDE_VisibleChanged
    End Sub

#End Region 'Form overrides

#Region " Implementation Functions "

    Private Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateQuoteSheet(False)
    End Sub

    ''' <summary>
    ''' Starts a refresh for the quote grid's symbol: it disables the update button, re-arms price
    ''' updates, stores the best-fit request and passes the current prices to OnFormUpdatePrice.
    ''' Without a symbol or prices nothing happens. On failure the error is shown, or only logged
    ''' when showErrorMsg is false, and the button is re-enabled here; otherwise BackgroundWork
    ''' re-enables it in its Finally.
    ''' </summary>
    Private Sub UpdateQuoteSheet(ByVal forceBestFit As Boolean, Optional ByVal showErrorMsg As Boolean = True)
        Try
            Dim currentSymbol = PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate").ToString()
            If String.IsNullOrEmpty(currentSymbol) Then
                Return
            End If

            Dim companyPrice As ICompanyPrices = Main.ptApplication.GetCurrentPrice(currentSymbol)

            If (companyPrice Is Nothing) Then
                Return
            End If

            ButtonUpdate.SetEnabledThreaded(False)
            ignorePriceUpdate = False
            mForceBestFit = forceBestFit

            OnFormUpdatePrice(companyPrice)
        Catch ex As Exception
            If showErrorMsg Then
                mMsgBox.ErrorMsg(ex)
            Else
                mMsgBox.LogErrorMsg(ex)
            End If
            ButtonUpdate.SetEnabledThreaded(True)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing strikes forces the rows to be rebuilt under the new configuration. Errors are
    ''' logged without a message box.
    ''' </summary>
    Protected Overrides Sub PriceConfigChange()
        m_currentSelectedExpiryTab.strikes = Nothing
        UpdateQuoteSheet(False, False)
    End Sub

#End Region 'Implementation Functions

End Class
End Namespace
