' Shows an option chain for one product, which is read from row 0's "col.cross.rate" cell of the
' quote grid, with expiry tabs, a calls/puts choice and a grid of strikes. BackgroundWork checks
' that an update belongs to the displayed product and stores its prices. It rebuilds the expiry
' tabs when the product changes, then calls UpdateGrid, which builds one match/update pair per
' strike and merges them. Tab and call/put changes stamp a new mParametersGUID under mSyncRoot, so
' an UpdateGrid run that started before the change discards its rows. Selected tab indexes are
' resolved against a freshly fetched expiry list, so tab order must match that list's order. Work
' arriving off the UI thread is marshalled with Invoke before any tab is touched.
Option Strict Off
Option Explicit On
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ProTrader.Utilities
Imports ProTrader.Base
Imports System.Text
Imports ProTrader.Controls
Imports ProTrader.Models.Application
Imports ProTrader.Models.Entities

Namespace Forms
Public Class PTFormOptionQuotes

#Region "Form Variables"
    Protected mCurrentPrice As IPrices
    Protected mCurrentCompanyPrices As ICompanyPrices
    ''' <summary>
    ''' Index of the tab that last received its selected text. SetTitleOfSelectedExpiry uses it to
    ''' restore that tab's unselected text, and GetPreviousListItem uses it to look up the matching
    ''' expiry.
    ''' </summary>
    Private mPrevTabIndex As Integer
    ''' <summary>
    ''' Set from strikes.AtTheMoneyIndex in UpdateGrid and compared with RowHandle + 1 when drawing
    ''' cells, so it counts rows from 1; it stays -1 until the first merge.
    ''' </summary>
    Private mAtTheMoneyRow As Integer = -1
    ''' <summary>
    ''' Strikes merged by the last UpdateGrid run; a strike that is missing from the next range is
    ''' still passed to MergeData as a match-only entry.
    ''' </summary>
    Private mShownStrikes As List(Of Double)
    ''' <summary>
    ''' Guard that makes a tab rebuild arriving while another is in progress return without doing
    ''' anything.
    ''' </summary>
    Private m_creatingTabs As Boolean = False
    Private Delegate Sub CreateTabPages_UIWorkDelegate(ByRef tabs As Generic.List(Of Models.PTListItem(Of ExpiryDisplay)))
    Private Delegate Sub SetTabTextDelegate(intTabIndex As Integer, strText As String)
    ''' <summary>
    ''' Product long name for which the expiry tabs were last built; BackgroundWork rebuilds the
    ''' tabs only when row 0 names a different product.
    ''' </summary>
    Private prevLongName As String = String.Empty

    Private Delegate Function GetSelectedTabTagDelegate() As Int16
    ''' <summary>
    ''' Distance of the at-the-money row below the top visible row, captured before a reload.
    ''' Nothing means MergedData has no scroll position to restore.
    ''' </summary>
    Private mRowFromATM As Integer? = Nothing
    ''' <summary>
    ''' Checked together with the user's option-trading permission before a link click opens an
    ''' order form.
    ''' </summary>
    Protected mTradingIsAllowed As Boolean = True
#End Region

    Private ReadOnly oqForTooltips As New Dictionary(Of Integer, IOptionQuote)
    ''' <summary>
    ''' Not loaded by a workspace and dockable.
    ''' </summary>
    Public Sub New()
        MyClass.New(False, True)
    End Sub
    Public Sub New(ByVal dockableWindow As Boolean)
        MyClass.New(False, dockableWindow)
    End Sub
    Protected Overrides ReadOnly Property CanAddRemoveRows As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Columns are created before AddNewRow and BestFitHeight so that the quote row and its height
    ''' are based on the final column set.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, True)   'This call is required by the Windows Form Designer.
        InitializeComponent() 'Add any initialization after the InitializeComponent() call
        If Not DesignMode Then
            mMsgBox = Models.Application.ApplicationModel.AppMsgBox
            CreateOptionGridColumns()
            PTQuoteGridView.AddNewRow()
            PTQuoteGridView.EnableHighlightTracking = False
            PTQuoteGrid.BestFitHeight()
            PTQuoteGrid.Dock = DockStyle.Top
            PanelBottom.Dock = DockStyle.Fill
            ' mCurrentCompanyPrices is not yet assigned here, so for the live form this call
            ' returns before building any tabs; BackgroundWork builds them once a product is
            ' known.
            CreateTabPages()
            mPrevTabIndex = 0

            RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
            RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")

            ' UpdateGrid treats an unchecked Calls button as puts, so calls are made the default
            ' when neither button is checked.
            If (Not RadioButtonCalls.Checked And Not RadioButtonPuts.Checked) Then
                RadioButtonCalls.Checked = True
            End If

            ' Starts with no selected expiry, so GetSelectedListItem returns Nothing and
            ' UpdateGrid does nothing until a tab is selected.
            TabControlExpiries.SelectedTabPageIndex = -1
            MenuAddAlert.Text = mStrings.GetValue("menu.add.alert")
            ' 24 * 60 * 60 * 1000 = 86,400,000 ms, one day, which keeps a hover tooltip up for as
            ' long as the pointer stays on the cell.
            ToolTip.AutoPopDelay = 24 * 60 * 60 * 1000
        End If
    End Sub
    ''' <summary>
    ''' Fetches the expiry list and hands it to createTabPages_UIWork. The historical form asks for
    ''' expiries by its company prices. The live form needs a product name, taken from the argument
    ''' or else from row 0, plus its short name and loaded company prices, and it returns without
    ''' changing the tabs if any of these is missing.
    ''' </summary>
    Protected Sub CreateTabPages(Optional Symbol As String = Nothing)
        Dim tabs As List(Of Models.PTListItem(Of ExpiryDisplay))
        If TypeOf Me Is PTFormHistoricalOptionQuotes Then
            tabs = Main.ptApplication.GetSymbolExpiries(mCurrentCompanyPrices)
        Else
            If String.IsNullOrEmpty(Symbol) Then
                Symbol = TryCast(PTQuoteGridView.GetRowCellValue(0, "col.cross.rate"), String)
                If String.IsNullOrEmpty(Symbol) Then
                    Exit Sub
                End If
            End If
            Dim cp As String = ApplicationModel.SymbolShortName(Symbol)
            If cp Is Nothing Then Exit Sub
            If mCurrentCompanyPrices Is Nothing Then
                Exit Sub
            End If
            tabs = Main.ptApplication.ExpiryList(cp)
        End If
        If tabs Is Nothing Then
            Exit Sub
        End If
        createTabPages_UIWork(tabs)
    End Sub
    ''' <summary>
    ''' Replaces every expiry tab with one page per list item, in list order, which is the order
    ''' GetSelectedListItem relies on when it indexes the same list. Calls from another thread are
    ''' re-invoked synchronously on the UI thread through the top-level control when there is one,
    ''' or else through the tab control itself, and the marshalling call then returns.
    ''' </summary>
    Private Sub createTabPages_UIWork(ByRef tabs As Generic.List(Of Models.PTListItem(Of ExpiryDisplay)))
        If mClosing Then
            Exit Sub
        End If
        If TabControlExpiries.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New CreateTabPages_UIWorkDelegate(AddressOf createTabPages_UIWork), tabs)
            Else
                TabControlExpiries.Invoke(New CreateTabPages_UIWorkDelegate(AddressOf createTabPages_UIWork), tabs)
            End If
            Exit Sub
        End If
        If m_creatingTabs Then
            Exit Sub
        End If
        ' Reset in the Finally block, so an exception while building pages cannot leave later
        ' rebuilds blocked.
        m_creatingTabs = True
        Try
            ' The selection is restored by position, not by expiry. If the new list differs from
            ' the old one, the same index can select a different expiry.
            Dim selName As Integer = TabControlExpiries.SelectedTabPageIndex
            TabControlExpiries.TabPages.Clear()
            ' The new tabs all show their unselected text; the old index may lie past them.
            mPrevTabIndex = 0
            Dim intIndex As Integer = 1
            For Each item As Models.PTListItem(Of ExpiryDisplay) In tabs
                Dim xtp As New DevExpress.XtraTab.XtraTabPage()
                xtp.Location = New System.Drawing.Point(4, 22)
                ' The tenor is the page name that the selectedExpiry setter matches against.
                xtp.Name = item.valueObject.tenor
                xtp.Size = New System.Drawing.Size(596, -2)
                xtp.TabIndex = intIndex
                intIndex += 1
                xtp.Text = item.valueObject.unselectedDisplay
                xtp.Visible = False
                ' The selectedExpiry getter reads the tenor back from this tag.
                xtp.Tag = item.valueObject
                TabControlExpiries.TabPages.Add(xtp)
            Next

            If selName > -1 Then
                TabControlExpiries.SelectedTabPageIndex = selName
            End If
            TabControlExpiries.ApplyXtraControlPageStyle(Main.workspace.styles.radItem)
        Finally
            m_creatingTabs = False
        End Try
    End Sub
    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.option.quotes")
        End Get
    End Property
    ''' <summary>
    ''' Appends the product long name and the selected expiry's display text to the default title
    ''' once prices are loaded and a tab is selected. The two appends leave two spaces between name
    ''' and expiry. Any exception, such as a selected item that cannot be resolved, falls back to
    ''' the plain default title.
    ''' </summary>
    Public Overrides ReadOnly Property Title As String
        Get
            Try
                Dim str As String = DefaultTitle
                Dim intIndex As Integer
                intIndex = GetTabSelectedIndex(TabControlExpiries)
                If Not mCurrentPrice Is Nothing And Not mCurrentCompanyPrices Is Nothing And intIndex <> -1 Then
                    str &= " - " & mCurrentPrice.SymbolLongName & " "
                    Dim exp As ExpiryDisplay = GetSelectedListItem.valueObject
                    str &= " " & exp.selectedDisplay
                End If
                Return str
            Catch ex As Exception
                Return DefaultTitle
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Defines the option grid's columns. col.cross.rate, optionquote and strike_precision are
    ''' hidden columns that carry per-row data: the product name that the price columns reference,
    ''' the quote object used for tooltips, and the strike decimals that the strike column reads.
    ''' Source columns exist only for dealers, and volatility columns only for dealers or when
    ''' prices are shown in volatility. UpdateGrid tests each column through the view's indexer
    ''' before filling it.
    ''' </summary>
    Private Sub CreateOptionGridColumns()
        If Not mStrings Is Nothing Then
            PtGridOptionView.CreateDataColumn("col.cross.rate", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
            PtGridOptionView.CreateDataColumn("optionquote", GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
            PtGridOptionView.CreateDataColumn("strike_precision", GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
            PtGridOptionView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 0, , , , , "strike_precision", , 6)
            PtGridOptionView.CreateDataColumn("col.status", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
            PtGridOptionView.CreateDataColumn("col.bid", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyleAndLink, ptGridFormatType.ProductPriceString, False, 1, , , , , "col.cross.rate", "lbl.no.bid", 34)
            PtGridOptionView.CreateDataColumn("col.ask", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyleAndLink, ptGridFormatType.ProductPriceString, False, 2, , , , , "col.cross.rate", "lbl.no.offer", 16)
            PtGridOptionView.CreateDataColumn("col.open", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 3, , , , , "col.cross.rate", "lbl.no.applicable", 5)
            PtGridOptionView.CreateDataColumn("col.high", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 4, , , , , "col.cross.rate", "lbl.no.applicable", 0)
            PtGridOptionView.CreateDataColumn("col.low", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 5, , , , , "col.cross.rate", "lbl.no.applicable", 0)
            PtGridOptionView.CreateDataColumn("col.chg", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 6, , , , , "col.cross.rate", "lbl.no.applicable", 35)
            PtGridOptionView.CreateDataColumn("col.last", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 7, , , , , "col.cross.rate", "lbl.no.applicable", 24)
            PtGridOptionView.CreateDataColumn("col.prob.percentage", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8, , , , , , "lbl.no.applicable", -16)
            PtGridOptionView.CreateDataColumn("col.range", GetType(Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 9, , , , , "col.cross.rate", "lbl.no.applicable", 30)
            PtGridOptionView.CreateDataColumn("col.percent.chg", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 10, , , , , , "lbl.no.applicable", 10)
            PtGridOptionView.CreateDataColumn("col.delta", GetType(Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 11, , "#.00", , , , "lbl.no.applicable", 19)
            PtGridOptionView.CreateDataColumn("col.volatility.percent", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 12, , , , , , "lbl.no.applicable", 34)
            PtGridOptionView.CreateDataColumn("col.skew.percent", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 14, , , , , , "lbl.no.applicable", 0)
            PtGridOptionView.CreateDataColumn("col.gamma", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 15, , "#.0000", , , , "lbl.no.applicable", 5)
            PtGridOptionView.CreateDataColumn("col.theta", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16, , "#.0000", , , , "lbl.no.applicable", 0)
            PtGridOptionView.CreateDataColumn("col.vega", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17, , "#.0000", , , , "lbl.no.applicable", 0)
            PtGridOptionView.CreateDataColumn("col.rho", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 18, , "#.0000", , , , "lbl.no.applicable", )
            PtGridOptionView.CreateDataColumn("col.psi", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19, , "#.0000", , , , "lbl.no.applicable", )

            PtGridOptionView.CreateDataColumn("col.spread", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 21, , , , , "col.cross.rate", "lbl.no.applicable", )
            PtGridOptionView.CreateDataColumn("col.high.low.mid", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 20, , , , , "col.cross.rate", "lbl.no.applicable", 0)

            If Main.ptApplication.bridgeTrader.IsDealer Then
                PtGridOptionView.CreateDataColumn("col.bid.source", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 22, , , , , , "lbl.no.applicable", )
                PtGridOptionView.CreateDataColumn("col.ask.source", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 23, , , , , , "lbl.no.applicable", )
            End If
            If Main.ptApplication.bridgeTrader.IsDealer Or Main.ptApplication.PriceInVol Then
                PtGridOptionView.CreateDataColumn("col.bid.vol", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 24, , , , , , "lbl.no.applicable", )
                PtGridOptionView.CreateDataColumn("col.ask.vol", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 25, , , , , , "lbl.no.applicable", )
            End If
            PtGridOptionView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)

            ' Rows are ordered by ascending strike, which is the order in which mAtTheMoneyRow is
            ' compared with row handles when cells are drawn.
            PtGridOptionView.SetSort("col.strike", DevExpress.Data.ColumnSortOrder.Ascending)
            ' These greeks and the high/low mid column start hidden; theta and delta stay visible.
            PtGridOptionView.Bands("col.gamma").Visible = False
            PtGridOptionView.Bands("col.vega").Visible = False
            PtGridOptionView.Bands("col.rho").Visible = False
            PtGridOptionView.Bands("col.psi").Visible = False
            PtGridOptionView.Bands("col.high.low.mid").Visible = False

            'for cash
            PTQuoteGridView.Bands("col.int.long.percentage").Visible = False
            PTQuoteGridView.Bands("col.int.long.base.currency").Visible = False
            PTQuoteGridView.Bands("col.int.short.percentage").Visible = False
            PTQuoteGridView.Bands("col.int.short.base.currency").Visible = False
            ' Pins the strike column to the left so it stays in view while scrolling across the
            ' greeks.
            PtGridOptionView.Bands("col.strike").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left

            ' The alert item's details are filled in by the OnBeforeAddAlert handler below.
            AddAlertMenuItem(PtGridOptionView, AddressOf AlertItem_Click)
        End If
    End Sub
    ''' <summary>
    ''' Swaps tab captions when the selection moves. The previously marked tab gets its unselected
    ''' text back if it holds a different expiry, and the selected tab gets its selected text.
    ''' Example: moving from tab 0 to tab 2 restores tab 0's caption, marks tab 2, and sets
    ''' mPrevTabIndex to 2.
    ''' </summary>
    Private Sub SetTitleOfSelectedExpiry()
        Dim selectedIndex As Integer
        Dim selListItem As Models.PTListItem(Of ExpiryDisplay)
        Dim prevListItem As Models.PTListItem(Of ExpiryDisplay)
        Dim exp As ExpiryDisplay

        selectedIndex = GetTabSelectedIndex(TabControlExpiries)
        selListItem = GetSelectedListItem()
        prevListItem = GetPreviousListItem()
        If selListItem Is Nothing Then
            Exit Sub
        Else
            exp = selListItem.valueObject
        End If
        If mCurrentCompanyPrices Is Nothing Then
            Exit Sub
        End If
        If mPrevTabIndex >= 0 And selListItem.value <> prevListItem.value Then
            Dim prevExp As ExpiryDisplay = prevListItem.valueObject
            SetTabText(mPrevTabIndex, prevExp.unselectedDisplay)
        End If

        ' Only writes the caption when it differs, so repeated grid updates on the same tab leave
        ' the tab control untouched.
        If TabControlExpiries.TabPages(selectedIndex).Text <> exp.selectedDisplay Then
            SetTabText(selectedIndex, exp.selectedDisplay)
        End If
        mPrevTabIndex = selectedIndex
    End Sub

    ''' <summary>
    ''' Runs only when the form is visible or a best fit is forced. The product shown in row 0
    ''' decides which prices are accepted: a missing companyPrice is looked up by that name (the
    ''' ByRef argument then carries it back to the caller), and prices for another product are
    ''' ignored.
    ''' </summary>
    Protected Overrides Sub BackgroundWork(symbol As String, ByRef companyPrice As ICompanyPrices, ClearBeforeMerge As Boolean, forceBestFit As Boolean)
        If forceBestFit OrElse Me.Visible Then
            Dim longName As String = TryCast(PTQuoteGridView.GetRowCellValue(DirectCast(PTQuoteGridView, DevExpress.XtraGrid.Views.Base.ColumnView).GetRowHandle(0), "col.cross.rate"), String)
            If String.IsNullOrEmpty(longName) Then Exit Sub
            If companyPrice Is Nothing Then
                companyPrice = Main.ptApplication.GetCurrentPrice(longName)
                If (companyPrice Is Nothing) Then
                    Exit Sub
                End If
            Else
                If longName <> companyPrice.Prices.SymbolLongName Then
                    Exit Sub
                End If
            End If
            ' CanContinuePriceUpdate is checked again before each stage rather than once, so the
            ' base work, the stored prices and the grid refresh are each skipped if it turns
            ' false.
            If CanContinuePriceUpdate() Then
                MyBase.BackgroundWork(symbol, companyPrice, ClearBeforeMerge, forceBestFit)
            End If
            Try
                If CanContinuePriceUpdate() Then
                    mCurrentPrice = companyPrice.Prices
                    mCurrentCompanyPrices = companyPrice
                End If
                ' Tabs are rebuilt only on a product change, because rebuilding resets the tab
                ' captions and the caption tracking.
                If longName <> prevLongName Then
                    prevLongName = longName
                    CreateTabPages(longName)
                End If
                If CanContinuePriceUpdate() Then
                    UpdateGrid(forceBestFit, ClearBeforeMerge)
                End If
            Catch ex As Exception
                ' Errors are logged only while the application is running and this form is not
                ' closing.
                If Main.ptApplication.running And Not mClosing Then
                    mMsgBox.LogErrorMsg(ex)
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sets one tab's caption. A call from another thread re-invokes this method on the UI thread,
    ''' where the else branch does the assignment.
    ''' </summary>
    Private Sub SetTabText(ByVal intTabIndex As Integer, ByVal strText As String)
        If TabControlExpiries.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New SetTabTextDelegate(AddressOf SetTabText), intTabIndex, strText)
            Else
                TabControlExpiries.Invoke(New SetTabTextDelegate(AddressOf SetTabText), intTabIndex, strText)
            End If
        Else
            TabControlExpiries.TabPages(intTabIndex).Text = strText
        End If
    End Sub

    ''' <summary>
    ''' Builds the dealer depth tooltip: a tab-aligned table with bid source, price and volatility
    ''' on the left of the "|" and ask volatility, price and source on the right. The row count is
    ''' the larger of the two depth lists, and the shorter side is padded with tabs. Example: 3 bid
    ''' levels and 1 ask level give 3 rows, and rows 2 and 3 have a blank ask side. Non-dealers get
    ''' an empty string.
    ''' </summary>
    Private Function CreateDepthString(ByRef optionQuoteRow As IOptionQuote) As String
        Dim sb As New StringBuilder()

        If Main.ptApplication.bridgeTrader.IsDealer Then

            ' The cast requires the quote to be a MibeVanPrices.COptionQuote; any other
            ' IOptionQuote raises InvalidCastException, which the hover handler catches and logs.
            Dim lB As System.Collections.Generic.List(Of MibeVanPrices.COptionQuote.accountOptionDataCache) = CType(optionQuoteRow, MibeVanPrices.COptionQuote).OptionDepth(PriceValueTypes.bid)
            Dim lA As System.Collections.Generic.List(Of MibeVanPrices.COptionQuote.accountOptionDataCache) = CType(optionQuoteRow, MibeVanPrices.COptionQuote).OptionDepth(PriceValueTypes.ask)


            ' Depth prices are shown with the product symbol's decimal places.
            Dim decimalValid As Integer = ApplicationModel.GetSymbolDecimalPlaces(mCurrentCompanyPrices.Prices.Symbol)
            Dim loopIter As Integer = 0
            If lB.Count > lA.Count Then
                loopIter = lB.Count
            Else
                loopIter = lA.Count
            End If


            sb.Append("Src " & vbTab & vbTab & "BidPips" & vbTab & vbTab & "BidVol" & vbTab & "|  AskVol" & vbTab & vbTab & "AskPips" & vbTab & vbTab & "Src" & vbNewLine)

            For i As Integer = 0 To loopIter - 1


                Dim lBItem As MibeVanPrices.COptionQuote.accountOptionDataCache = Nothing
                If i < lB.Count Then lBItem = lB(i)
                Dim lAItem As MibeVanPrices.COptionQuote.accountOptionDataCache = Nothing
                If i < lA.Count Then lAItem = lA(i)


                If lBItem Is Nothing Then
                    sb.Append(vbTab & vbTab & vbTab & vbTab & "|" & vbTab)
                Else
                    sb.Append(lBItem.feedInfoUsed.ShortName)
                    ' A source with status text is written as its short name, then "*" and the
                    ' status text, in place of the tab that normally follows the name.
                    If Not String.IsNullOrEmpty(lBItem.StatusText) Then
                        sb.Append("*" & lBItem.StatusText)
                    Else
                        sb.Append(vbTab)
                    End If
                    ' The "0.00 %" format multiplies by 100, so a volatility of 0.1234 prints as
                    ' "12.34 %".
                    sb.Append(vbTab & FormatValueWithDecimals(lBItem.value.Raw, decimalValid) & vbTab & vbTab & Microsoft.VisualBasic.Format(lBItem.volatility.Trader, "0.00 %") & vbTab & "|  ")
                End If
                If lAItem Is Nothing Then
                    sb.Append(vbTab & vbTab & vbTab & vbTab)
                Else
                    sb.Append(Microsoft.VisualBasic.Format(lAItem.volatility.Trader, "0.00 %") & "  " & vbTab & FormatValueWithDecimals(lAItem.value.Raw, decimalValid))
                    If Not String.IsNullOrEmpty(lAItem.StatusText) Then
                        sb.Append(vbTab & "   " & lAItem.feedInfoUsed.ShortName & "*" & lAItem.StatusText)
                    Else
                        sb.Append(vbTab & vbTab & lAItem.feedInfoUsed.ShortName)
                    End If
                End If
                sb.Append(vbNewLine)
            Next
        End If

        Return sb.ToString
    End Function
    ''' <summary>
    ''' Resolves the selected tab to its expiry by indexing a freshly fetched expiry list with the
    ''' tab index, instead of reading the tab's Tag, so it only matches while the tabs were built
    ''' from that same list. It returns Nothing when no tab is selected, prices are not loaded or
    ''' row 0 names no product. Lookup errors are logged and also give Nothing.
    ''' </summary>
    Protected Function GetSelectedListItem() As Models.PTListItem(Of ExpiryDisplay)
        Dim lst As Models.PTListItem(Of ExpiryDisplay) = Nothing
        Try
            Dim selIndex As Integer = GetTabSelectedIndex(TabControlExpiries)
            If selIndex < 0 Or (mCurrentPrice Is Nothing) Or (mCurrentCompanyPrices Is Nothing) Then
                Return Nothing
            End If
            Dim longName As String = DirectCast(PTQuoteGridView, DevExpress.XtraGrid.Views.Base.ColumnView).GetRowCellDisplayText(0, "col.cross.rate")
            If longName = "" Then Return Nothing
            Dim shortName As String = ApplicationModel.SymbolShortName(longName)
            If shortName Is Nothing Then Return Nothing
            If TypeOf Me Is PTFormHistoricalOptionQuotes Then
                lst = Main.ptApplication.GetSymbolExpiries(mCurrentCompanyPrices)(selIndex)
            Else
                lst = Main.ptApplication.ExpiryList(shortName)(selIndex)
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        End Try
        GetSelectedListItem = lst
    End Function

    ''' <summary>
    ''' Same lookup as GetSelectedListItem but at mPrevTabIndex, and without a Try, so an index or
    ''' lookup exception reaches the caller.
    ''' </summary>
    Protected Function GetPreviousListItem() As Models.PTListItem(Of ExpiryDisplay)
        Dim lst As Models.PTListItem(Of ExpiryDisplay)

        Dim selIndex As Integer = GetTabSelectedIndex(TabControlExpiries)
        If selIndex < 0 Or (mCurrentPrice Is Nothing) Or (mCurrentCompanyPrices Is Nothing) Then
            GetPreviousListItem = Nothing
            Exit Function
        End If
        Dim longName As String = DirectCast(PTQuoteGridView, DevExpress.XtraGrid.Views.Base.ColumnView).GetRowCellDisplayText(0, "col.cross.rate")
        If longName = "" Then GetPreviousListItem = Nothing : Exit Function
        Dim shortName As String = ApplicationModel.SymbolShortName(longName)
        If shortName Is Nothing Then GetPreviousListItem = Nothing : Exit Function
        If TypeOf Me Is PTFormHistoricalOptionQuotes Then
            lst = Main.ptApplication.GetSymbolExpiries(mCurrentCompanyPrices)(mPrevTabIndex)
        Else
            lst = Main.ptApplication.ExpiryList(shortName)(mPrevTabIndex)
        End If
        GetPreviousListItem = lst
    End Function
    ''' <summary>
    ''' Rebuilds the option rows for the selected expiry and the call/put choice. It takes the
    ''' strikes from live prices, or from the historical row at GetRequestedDate, and builds a match
    ''' row keyed on strike and an update row per strike. Strikes shown last time but absent now are
    ''' added as match-only entries. The merge happens only if mParametersGUID still equals the
    ''' value captured at the start.
    ''' </summary>
    Private Sub UpdateGrid(ByVal forceBestFit As Boolean, ByVal ClearBeforeMerge As Boolean)
        Dim selListItem As Models.PTListItem(Of ExpiryDisplay)
        Try
            selListItem = GetSelectedListItem()

            If selListItem Is Nothing Or mCurrentPrice Is Nothing Or mCurrentCompanyPrices Is Nothing Then Exit Sub

            Dim exp As ExpiryDisplay = selListItem.valueObject
            Dim oType As fxbOptionType
            If RadioButtonCalls.Checked Then
                oType = fxbOptionType.Call
            Else
                oType = fxbOptionType.Put
            End If
            Dim strikes As IOptionQuoteRange
            Dim paramGuid As New Guid
            ' Captures the parameter stamp before reading data. If a tab or call/put change
            ' replaces it while the strikes are processed, the comparison before the merge fails
            ' and these rows are dropped.
            SyncLock mSyncRoot
                paramGuid = New Guid(mParametersGUID.ToString())
            End SyncLock
            If Not mIsHistoricalData Then
                strikes = PricesDataProvider.CurrentOptionQuoteRange(oType, exp.tenor, mCurrentCompanyPrices)

            Else
                strikes = PricesDataProvider.CurrentPTOptionQuoteRow(exp.tenor, mCurrentCompanyPrices).newUpdatedOptionQuoteRange(oType, mIsHistoricalData, GetRequestedDate)
            End If

            Dim rowsToMergeList As New List(Of ProTrader.Controls.PTGridDEView.bulkMatchUpdateData)
            If mShownStrikes Is Nothing Then
                mShownStrikes = New List(Of Double)
            End If
            ' Example: strikes 1.10, 1.20 and 1.30 shown before and 1.20, 1.30 and 1.40 now leave
            ' 1.10 in prevStrikes after the loop.
            Dim prevStrikes As List(Of Double) = mShownStrikes.ToList()
            mShownStrikes.Clear()

            Dim productLongName As String = mCurrentPrice.SymbolLongName
            Dim strikeDecimals As Integer = ApplicationModel.GetStrikeDecimalPlaces(productLongName, strikes)
            Dim optQuote As IOptionQuote
            ' The strike range is indexed from 1 to Count.
            For j As Integer = 1 To strikes.Count
                optQuote = strikes.Item(j)
                Dim match As New ProTrader.Controls.PTGridRow
                Dim update As New ProTrader.Controls.PTGridRow
                match("col.strike") = optQuote.StrikePrice
                mShownStrikes.Add(optQuote.StrikePrice)
                If prevStrikes.Contains(optQuote.StrikePrice) Then prevStrikes.Remove(optQuote.StrikePrice)
                update("col.cross.rate") = productLongName
                update("optionquote") = optQuote
                update("strike_precision") = strikeDecimals
                Try
                    ' Bid and status are written for every strike, but the other fields only when
                    ' the status is ok, so a row with a bad status keeps no fresh values apart
                    ' from these two.
                    update("col.bid") = optQuote.PriceData(PriceValueTypes.bid)
                    update("col.status") = optQuote.Status
                    If optQuote.Status = MibeVanPricesInterfaces.PriceDataStatus.ok Then
                        If PtGridOptionView("col.ask") Then
                            update("col.ask") = optQuote.PriceData(PriceValueTypes.ask)
                        End If
                        If PtGridOptionView("col.high") Then
                            update("col.high") = optQuote.PriceData(PriceValueTypes.high)
                        End If
                        If PtGridOptionView("col.low") Then
                            update("col.low") = optQuote.PriceData(PriceValueTypes.low)
                        End If
                        If PtGridOptionView("col.open") Then
                            update("col.open") = optQuote.PriceData(PriceValueTypes.open)
                        End If
                        If PtGridOptionView("col.last") Then
                            update("col.last") = optQuote.PriceData(PriceValueTypes.last)
                        End If

                        If PtGridOptionView("col.bid.source") Then
                            update("col.bid.source") = DirectCast(optQuote, MibeVanPrices.COptionQuote).SettingsFeedInfoUsed(PriceValueTypes.bid).ShortName
                        End If
                        If PtGridOptionView("col.ask.source") Then
                            update("col.ask.source") = DirectCast(optQuote, MibeVanPrices.COptionQuote).SettingsFeedInfoUsed(PriceValueTypes.ask).ShortName
                        End If
                        If PtGridOptionView("col.bid.vol") Then
                            ' The volatility columns show the first depth level on each side.
                            update("col.bid.vol") = Microsoft.VisualBasic.Format(CType(optQuote, MibeVanPrices.COptionQuote).OptionDepth(PriceValueTypes.bid)(0).volatility.Trader, "0.00 %")
                        End If
                        If PtGridOptionView("col.ask.vol") Then
                            update("col.ask.vol") = Microsoft.VisualBasic.Format(CType(optQuote, MibeVanPrices.COptionQuote).OptionDepth(PriceValueTypes.ask)(0).volatility.Trader, "0.00 %")
                        End If

                        If PtGridOptionView("col.chg") Then
                            update("col.chg") = optQuote.CalcData(CalcValueTypes.point)
                        End If

                        If PtGridOptionView("col.prob.percentage") Then
                            update("col.prob.percentage") = Microsoft.VisualBasic.Format(optQuote.OptionCalcData(OptionCalcValueTypes.percentProbability), "0.00 %")
                        End If
                        If PtGridOptionView("col.range") Then
                            update("col.range") = optQuote.CalcData(CalcValueTypes.range)
                        End If
                        If PtGridOptionView("col.delta") Then
                            update("col.delta") = optQuote.GreekData(GreekValueTypes.delta)
                        End If
                        If PtGridOptionView("col.theta") Then
                            update("col.theta") = optQuote.GreekData(GreekValueTypes.theta)
                        End If
                        If PtGridOptionView("col.gamma") Then
                            update("col.gamma") = optQuote.GreekData(GreekValueTypes.gamma)
                        End If
                        If PtGridOptionView("col.psi") Then
                            update("col.psi") = optQuote.GreekData(GreekValueTypes.psi)
                        End If
                        If PtGridOptionView("col.rho") Then
                            update("col.rho") = optQuote.GreekData(GreekValueTypes.rho)
                        End If
                        If PtGridOptionView("col.vega") Then
                            update("col.vega") = optQuote.GreekData(GreekValueTypes.vega)
                        End If
                        If PtGridOptionView("col.volatility.percent") Then
                            update("col.volatility.percent") = Microsoft.VisualBasic.Format(optQuote.OptionCalcData(OptionCalcValueTypes.volatility), "0.00 %")
                        End If
                        If PtGridOptionView("col.skew.percent") Then
                            update("col.skew.percent") = Microsoft.VisualBasic.Format(optQuote.OptionCalcData(OptionCalcValueTypes.skew), "0.00 %")
                        End If
                        If PtGridOptionView("col.percent.chg") Then
                            update("col.percent.chg") = Microsoft.VisualBasic.Format(optQuote.CalcData(CalcValueTypes.percent), "0.00 %")
                        End If
                        If PtGridOptionView("col.spread") Then
                            update("col.spread") = optQuote.CalcData(CalcValueTypes.spread)
                        End If
                        If PtGridOptionView("col.high.low.mid") Then
                            update("col.high.low.mid") = optQuote.CalcData(CalcValueTypes.high_low_mid)
                        End If

                    End If
                Catch ex As Exception
                    ' Any failure while reading a strike's values marks that row bad, which then
                    ' clears its bid and ask below instead of aborting the whole update.
                    update("col.status") = PriceDataStatus.bad
                End Try

                ' Rows whose status is not ok have their bid and ask set to Nothing, so stale
                ' prices are not shown as tradable links.
                If CInt(update("col.status").Value) <> PriceDataStatus.ok Then
                    update("col.bid") = Nothing
                    update("col.ask") = Nothing
                End If
                rowsToMergeList.Add(New ProTrader.Controls.PTGridDEView.bulkMatchUpdateData(match, update, match))
            Next

            For Each additionalStrike As Double In prevStrikes
                Dim firstCol As New ProTrader.Controls.PTGridRow
                firstCol("col.strike") = additionalStrike
                rowsToMergeList.Add(New ProTrader.Controls.PTGridDEView.bulkMatchUpdateData(firstCol))
            Next

            SyncLock mSyncRoot
                ' The clear, the at-the-money index and the merge are applied together under the
                ' lock, so a cell draw never pairs a new row set with an old at-the-money index
                ' taken from this update.
                If Object.Equals(paramGuid, mParametersGUID) Then
                    If ClearBeforeMerge Then
                        PtGridOptionView.DataClear(False)
                    End If
                    mAtTheMoneyRow = strikes.AtTheMoneyIndex
                    PtGridOptionView.MergeData(rowsToMergeList, forceBestFit)

                End If
            End SyncLock
            ' Captions and the window title are refreshed even when a newer parameter stamp caused
            ' the merge to be skipped.
            SetTitleOfSelectedExpiry()
            SetWindowTitle()
            If forceBestFit Then PTQuoteGridView.BestFitColumns(True)
        Catch ex As Exception
            If Main.ptApplication.running And Not mClosing Then
                mMsgBox.LogErrorMsg(ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies the workspace grid and tab styles, then repaints the tabs.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PtGridOptionView.Style = Main.workspace.styles.grid
        TabControlExpiries.Appearance.BackColor = mWindowStyle.backColor.ToColor()
        TabControlExpiries.ApplyXtraControlPageStyle(Main.workspace.styles.radItem)
        TabControlExpiries.Refresh()
    End Sub
#Region "Option Quote Form Interface"
    ''' <summary>
    ''' Get or set selected expiry
    ''' </summary>
    ''' <value>expiry short name</value>
    ''' <returns>expiry short name</returns>
    ''' <remarks>For TenorAll set to string.empty</remarks>
    Public Property selectedExpiry As String
        Get
            ' -1 means no tab is selected, which the getter reports as "".
            If TabControlExpiries.SelectedTabPageIndex < 0 Then
                Return ""
            Else
                Return DirectCast(TabControlExpiries.SelectedTabPage.Tag, ExpiryDisplay).tenor
            End If
        End Get
        Set(value As String)
            ' Without loaded prices there are no tabs to match, so prices are looked up from row 0
            ' and the tabs are built first; any failure is ignored and the matching below runs on
            ' whatever tabs exist.
            If mCurrentCompanyPrices Is Nothing Then
                Try
                    mCurrentCompanyPrices = Main.ptApplication.GetCurrentPrice(DirectCast(PTQuoteGridView, DevExpress.XtraGrid.Views.Base.ColumnView).GetRowCellDisplayText(0, "col.cross.rate"))
                    CreateTabPages()
                Catch ex As Exception

                End Try
            End If

            If value = "" Then
                TabControlExpiries.SelectedTabPageIndex = 0
            End If
            ' Tabs are named by tenor, so the first tab whose name equals the value is selected;
            ' an unknown or empty value ends on the first tab.
            For i As Integer = 0 To TabControlExpiries.TabPages.Count - 1
                If TabControlExpiries.TabPages.Item(i).Name = value Then
                    TabControlExpiries.SelectedTabPageIndex = i
                    Exit Property
                End If
            Next i
            TabControlExpiries.SelectedTabPageIndex = 0
        End Set
    End Property
#End Region

    ''' <summary>
    ''' On an expiry change the handler records how far the at-the-money row sits below the top row
    ''' and stamps new parameters, so any UpdateGrid already running drops its rows. It then
    ''' requests a cleared reload if the form has been shown. Example: at-the-money row 40 with top
    ''' row 30 stores 10, so if the reload puts the at-the-money row at 45, MergedData scrolls the
    ''' top to 35.
    ''' </summary>
    Private Sub TabControlExpiries_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControlExpiries.SelectedPageChanged
        If DesignMode Then Exit Sub
        Try
            Dim idx As Integer
            idx = GetTabSelectedIndex(TabControlExpiries)
            If idx < 0 Then
                Exit Sub
            End If
            If mCurrentCompanyPrices Is Nothing Then
                Exit Sub
            End If
            ' The wait cursor set here is reset in the MergedData handler after the reload merges,
            ' or in the Catch block on failure.
            If Not groupIsLoading Then Me.Cursor = Cursors.WaitCursor
            SyncLock mSyncRoot
                mRowFromATM = mAtTheMoneyRow - PtGridOptionView.TopRowIndex
                mParametersGUID = Guid.NewGuid()
                If mShown Then UpdateData(mCurrentCompanyPrices.Prices.SymbolLongName, mCurrentCompanyPrices, True, False)
            End SyncLock
            NotifyWorkspaceChanged()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ApplicationModel.AppMsgBox.DebugMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Date passed to the historical strike lookup in UpdateGrid; the live path does not use it.
    ''' </summary>
    Protected Overridable Function GetRequestedDate() As Date
        Return Main.ptApplication.GetServerTime()
    End Function
    ''' <summary>
    ''' Reloads the grid for the new option type, with the same scroll capture and parameter stamp
    ''' as an expiry change. The puts button routes here as well, because UpdateGrid reads the radio
    ''' buttons itself.
    ''' </summary>
    Private Sub RadioButtonCalls_Click(sender As Object, e As EventArgs) Handles RadioButtonCalls.Click
        Try
            If mClosing Then
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            If mCurrentCompanyPrices IsNot Nothing Then
                mRowFromATM = mAtTheMoneyRow - PtGridOptionView.TopRowIndex
                SyncLock mSyncRoot
                    mParametersGUID = Guid.NewGuid()
                    UpdateData(mCurrentCompanyPrices.Prices.SymbolLongName, mCurrentCompanyPrices, True, False)
                End SyncLock
                NotifyWorkspaceChanged()
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub RadioButtonPuts_Click(sender As Object, e As EventArgs) Handles RadioButtonPuts.Click
        RadioButtonCalls_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Builds hover tooltips from the row's hidden optionquote value. For dealers, the source and
    ''' volatility columns show the depth table from CreateDepthString. Otherwise the bid and ask
    ''' columns show the quote tooltip, passing Buy for bid and Sell for ask. Any error is logged
    ''' and no tooltip is set.
    ''' </summary>
    Private Sub PtGridOptionView_HoverRowCell(sender As Object, e As ProTrader.Controls.PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PtGridOptionView.HoverRowCell
        Try
            If mCurrentCompanyPrices IsNot Nothing Then
                If (Main.ptApplication.bridgeTrader.IsDealer AndAlso (e.Column.FieldName = "col.bid.source" Or e.Column.FieldName = "col.ask.source" Or e.Column.FieldName = "col.bid.vol" Or e.Column.FieldName = "col.ask.vol")) Then

                    Dim ioq As IOptionQuote = TryCast(PtGridOptionView.GetRowCellValue(e.rowHandle, "optionquote"), IOptionQuote)
                    If ioq IsNot Nothing Then
                        e.tooltipText = CreateDepthString(ioq)
                    End If
                Else
                    If e.Column.FieldName = "col.bid" OrElse e.Column.FieldName = "col.ask" Then
                        Dim p As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Sell
                        If e.Column.FieldName = "col.bid" Then
                            p = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy
                        End If
                        Dim ioq As IOptionQuote = TryCast(PtGridOptionView.GetRowCellValue(e.rowHandle, "optionquote"), IOptionQuote)
                        If ioq IsNot Nothing Then
                            ' The tooltip prices use the product symbol's decimal places.
                            Dim num As Integer = ApplicationModel.GetSymbolDecimalPlaces(mCurrentCompanyPrices.Prices.Symbol)
                            e.tooltipText = ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(ioq, p, num)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ApplicationModel.Logger.WriteToLog("Error creating tooltip " & ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the order form from a clicked price link. The click needs both the form's trading flag
    ''' and the user's option-trading permission, plus a row with a product name and an ok status,
    ''' so rows with cleared prices do nothing. The put or call choice travels separately as
    ''' optType; the order operation names only buy or sell.
    ''' </summary>
    Private Sub PtGridOptionView_LinkCellClicked(sender As Object, e As ProTrader.Controls.LinkCellEventArgs) Handles PtGridOptionView.LinkCellClicked
        If Not (mTradingIsAllowed AndAlso Base.PTUser.currentUser.AllowOptionTrading) Then Exit Sub
        Dim longProductName As String = TryCast(PtGridOptionView.GetRowCellValue(e.rowHandle, "col.cross.rate"), String)
        If String.IsNullOrEmpty(longProductName) Then Exit Sub
        If Not CInt(PtGridOptionView.GetRowCellValue(e.rowHandle, "col.status")) = PriceDataStatus.ok Then Exit Sub
        Dim productName As String = ApplicationModel.SymbolShortName(longProductName)
        Dim optType As MibeVanPricesInterfaces.fxbOptionType
        If RadioButtonCalls.Checked Then
            optType = MibeVanPricesInterfaces.fxbOptionType.Call
        Else
            optType = MibeVanPricesInterfaces.fxbOptionType.Put
        End If
        Dim orderOp As Models.PTOrderOperationType
        ' Ask opens an option buy and bid an option sell. Any other link column opens a new order.
        If e.col.FieldName = "col.ask" Then
            orderOp = Models.PTOrderOperationType.buyCall
        ElseIf e.col.FieldName = "col.bid" Then
            orderOp = Models.PTOrderOperationType.sellCall
        Else
            orderOp = Models.PTOrderOperationType.newOrder
        End If
        ' The strike is parsed from the cell's text, and the expiry passed on is the selected
        ' tab's tenor.
        Dim strike As Double = ProTrader.Utilities.Conversion.StrToDouble(PtGridOptionView.GetRowCellValue(e.rowHandle, "col.strike").ToString)
        Dim form As Base.IOrderForm = Main.mainForm.GetOrderForm()
        form.InitializeForm(orderOp, productName, 0, Nothing, optType, strike, selectedExpiry)
        form.DisplayForm()
    End Sub

    ''' <summary>
    ''' Rebuilding the tabs leaves every caption unselected, so the selected tab's caption is
    ''' reapplied before the radio labels are localised.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()

        CreateTabPages()
        SetTitleOfSelectedExpiry()

        RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
        RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")
        MyBase.UpdateLanguage()
    End Sub


    Private Sub PTFormOptionQuotes_OnBeforeAddAlert(ByVal sender As Object, ByRef alert As PTPriceAlert) Handles Me.OnBeforeAddAlert

        ' The same alert menu item can be raised from other menus, so only clicks from this grid's
        ' context menu fill the alert.
        If Not PtGridOptionView.ContextMenu.Equals(DirectCast(sender, ToolStripMenuItem).GetCurrentParent()) Then Exit Sub

        If PtGridOptionView.MenuShownForRowHandle = DevExpress.XtraGrid.GridControl.InvalidRowHandle Then Exit Sub
        ' The alert is a buy when the focused column is ask and a sell otherwise, and it takes its
        ' price from that side's cell.
        Dim isBuy As Boolean = (PtGridOptionView.FocusedColumn.FieldName = "col.ask")
        Dim strike As Double = CDbl(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.strike"))
        Dim price As Double
        Try
            If isBuy Then
                price = CDbl(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.ask"))
            Else
                price = CDbl(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.bid"))
            End If
        Catch ex As Exception
            ' A cell that cannot be converted to a number gives a price of 0.
            price = 0
        End Try

        With alert
            .productLongName = TryCast(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.cross.rate"), String)
            .productShortName = ApplicationModel.SymbolShortName(.productLongName)
            .isCash = False
            .isPut = RadioButtonPuts.Checked
            .strike = strike
            .isBuy = isBuy
            .price = price
            If Not mCurrentCompanyPrices Is Nothing Then
                ' The expiry date comes from the price settings for the selected tenor, evaluated
                ' at the bridge server's current time.
                .expiry = mCurrentCompanyPrices.Settings.PricesSettings(Me.selectedExpiry, Main.ptApplication.bridgeTrader.ServerDateTime()).ExpirationDate
            End If
        End With
    End Sub

    Protected Overrides Sub ClearGrid()
        MyBase.ClearGrid()
        PtGridOptionView.DataClear(False)
    End Sub
    ''' <summary>
    ''' Refreshes the current strikes in place, with no clear and no best fit.
    ''' </summary>
    Protected Overrides Sub PriceConfigChange()
        UpdateGrid(False, False)
    End Sub

    Private Sub PtGridOptionView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridOptionView.CustomDrawCell
        ' RowHandle + 1 compares the grid's 0-based handles with the 1-based at-the-money index,
        ' so two rows are marked. Example: an index of 5 highlights handles 4 and 5.
        If e.RowHandle + 1 = mAtTheMoneyRow Or e.RowHandle + 1 = mAtTheMoneyRow + 1 Then
            e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Bold)
            ' Bid and ask cells whose colour differs from the default row colour, such as up/down
            ' colouring, keep that colour and are only made bold.
            If e.Column.FieldName = "col.bid" OrElse e.Column.FieldName = "col.ask" Then
                If e.Appearance.ForeColor <> Main.workspace.styles.grid.fontRow.foreColor Then
                    Exit Sub
                End If
            End If
            e.Appearance.ForeColor = Main.workspace.styles.grid.ATMRowColor.ToColor
        End If
        If e.Column.FieldName = "col.strike" Then
            e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Bold)
        End If
    End Sub
    ''' <summary>
    ''' After each merge this handler either centres the at-the-money row or restores the offset
    ''' captured before a reload, and it clears both requests so later merges leave the scroll
    ''' alone. Centering uses half the visible rows. Example: 20 visible rows with the at-the-money
    ''' row at 40 give a top row of 40 - 10 + 1 = 31, clamped at 0.
    ''' </summary>
    Private Sub PtGridOptionView_MergedData(sender As Object, e As ProTrader.Controls.PTGridDEView.mergedDataEventArgs) Handles PtGridOptionView.MergedData
        If mCenterATMRows OrElse mRowFromATM IsNot Nothing Then
            Dim middleRow As Integer = -1
            SyncLock mSyncRoot
                If mCenterATMRows Then
                    middleRow = -1
                ElseIf (mRowFromATM IsNot Nothing) Then
                    middleRow = mAtTheMoneyRow - mRowFromATM
                End If
                mCenterATMRows = False
                mRowFromATM = Nothing
            End SyncLock
            If middleRow = -1 Then
                middleRow = modBridgeTraderHelper.Round(PtGridOptionDE.VisibleRowsCount / 2, 0)
                middleRow = mAtTheMoneyRow - middleRow + 1
                If middleRow < 0 Then middleRow = 0
            End If
            PtGridOptionView.TopRowIndex = middleRow
        End If
        ' Ends the wait cursor set by the tab and call/put handlers.
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub PtGridOptionView_ShowGridMenu(sender As Object, e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PtGridOptionView.ShowGridMenu
    End Sub

    Private Sub PTFormOptionQuotes_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Not Me.DesignMode Then

            ' this causes a first tab page (TAB) to be shown always, means the first asset tabs never get 'slected'
            Me.TabControlExpiries.FirstVisiblePageIndex = Math.Max(Me.TabControlExpiries.SelectedTabPageIndex - 3, 0)

        End If
    End Sub
End Class
End Namespace
