' Abstract base form for a live cash-quote grid, with one row per cross rate. The constructor
' builds the column layout once. UpdateRowsWithPrice then turns each ICompanyPrices update into a
' key row plus a price row, merges them into the grid and shows the grid that OnWorkspaceLoad hid.
' Pip values and daily carry costs use the application's base currency, the mIsHistoricalData flag
' and a date that subclasses can override through GetExchangeRateDate. Context-menu helpers add
' alert and chart entries, and clicking a link cell opens a trade order for the row's symbol.
Imports ProTrader.Main
Imports DevExpress.XtraEditors
Imports ProTrader.Controls
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports DevExpress.Utils
Imports Models
Imports Models.Application
Imports ProTrader.Utilities

Namespace Forms

	Partial Public MustInherit Class PTFormCashQuoteGrid
		Inherits PTFormPrices

		''' <summary>
		''' Passed to every GetPipValue and GetExchangeRate call in UpdateRowsWithPrice. This class
		''' never changes it from False, so a subclass that shows historical prices must set it
		''' before rows are updated.
		''' </summary>
		Protected mIsHistoricalData As Boolean = False

		''' <summary>
		''' Captured once per instance from Main.ptApplication when the field initializer runs, just
		''' after the base constructor returns. It supplies base currency, pip values, exchange
		''' rates, server time and the alert manager.
		''' </summary>
		Protected mApplication As PTApplication = Main.ptApplication

		''' <summary>
		''' Defaults to not loaded by a workspace and dockable.
		''' </summary>
		Public Sub New()
			' This is used for the cross rate default
			Me.New(False, True)
		End Sub

		Public Sub New(ByVal dockableWindow As Boolean)
			' This is used for the cross rate default
			Me.New(False, dockableWindow)
		End Sub

		''' <summary>
		''' Main constructor. The other overloads chain here, so every instance builds its grid
		''' columns unless the form is being shown in the designer.
		''' </summary>
		Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean,
					   Optional ByVal handleConfigurationEvents As Boolean = False)
			' This call is required by the Windows Form Designer.
			MyBase.New(LoadedByWorkspace, dockableWindow, handleConfigurationEvents)

			'This call is required by the WinForm Designer.
			InitializeComponent()
			'Add any initialization after the InitializeComponent() call.
			If DesignMode = False Then
				' Must follow InitializeComponent, because PTQuoteGridView is only created there.
				CreateGridColumns()
			End If
		End Sub

#Region "Load grid data on demand"

		''' <summary>
		''' Hides the grid while a workspace restores this form. UpdateRowsWithPrice makes it
		''' visible again when the first price arrives, so no empty grid is shown in between.
		''' </summary>
		Public Overrides Sub OnWorkspaceLoad()
			PTQuoteGrid.Visible = False
		End Sub

		''' <summary>
		''' Read only once, inside CreateGridColumns during base construction, before a subclass
		''' constructor body runs. An override should therefore return a value that does not rely on
		''' state the subclass sets up in its own constructor. True switches col.time from time-only
		''' to short date with time.
		''' </summary>
		Protected Overridable ReadOnly Property mIncludeDateInTimeColumn() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region

		''' <summary>
		''' Handlers receive the new alert ByRef so they can fill it in (for example with the
		''' focused row's symbol) before the alert dialog appears.
		''' </summary>
		Protected Delegate Sub OnBeforeAddAlertEventHandler(ByVal sender As Object, ByRef alert As PTPriceAlert)

		Protected Event OnBeforeAddAlert As OnBeforeAddAlertEventHandler

		''' <summary>
		''' Applies the base styling first, then re-applies the workspace grid style so this grid
		''' follows style changes.
		''' </summary>
		Public Overrides Sub UpdateStyle()
			MyBase.UpdateStyle()
			PTQuoteGridView.Style = Main.workspace.styles.grid
		End Sub

		''' <summary>
		''' Builds the full column schema, then the layout. It is skipped when mStrings is Nothing
		''' or in design mode, so the grid then has no columns. Columns are created under their
		''' resource-style keys, and UpdateRowsWithPrice must add values under exactly these keys.
		''' The integer after the Boolean runs 0 to 18 across the visible columns, with -1 for symID
		''' and col.spread. Price columns name col.cross.rate in a later argument, in the same slot
		''' where col.pip.dollar passes "2".
		''' </summary>
		Protected Sub CreateGridColumns()
			If Not mStrings Is Nothing AndAlso Not DesignMode Then

				' Time-only by default; date plus time when a subclass overrides
				' mIncludeDateInTimeColumn.
				Dim formatType As ptGridFormatType = ptGridFormatType.DateFormatShortTimeOnly
				If mIncludeDateInTimeColumn Then
					formatType = ptGridFormatType.DateFormatWithShortDate
				End If

				' Hidden integer column that carries the symbol ID alongside each row's values.
				PTQuoteGridView.CreateDataColumn("symID", GetType(Integer), Nothing,
				   DevExpress.Utils.HorzAlignment.Far,
				   ptGridColumnType.NotShownInGrid,
				   ptGridFormatType.Normal,
				   False, -1, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, Nothing, Nothing, Nothing)

				' The only column created with True in the Boolean slot, and its text identifies
				' each row. UpdateRowsWithPrice merges on it, ClearGrid clears by it, and both
				' click handlers read it to get the symbol.
				PTQuoteGridView.CreateDataColumn("col.cross.rate",
							GetType(String), Nothing,
					DevExpress.Utils.HorzAlignment.Near,
					ptGridColumnType.ProductCombobox,
					ptGridFormatType.Normal,
					True, 0, DevExpress.Utils.FormatType.None, Nothing, -1,
					Nothing, Nothing, Nothing, 0)

				' Bid and ask use the link column type, so clicks on them can reach
				' PtGrid_OnLinkClick.
				PTQuoteGridView.CreateDataColumn("col.bid", GetType(Decimal), Nothing,
				   DevExpress.Utils.HorzAlignment.Far,
				   ptGridColumnType.HigherLowerColorStyleAndLink,
				   ptGridFormatType.ProductPriceString,
				   False, 1, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 32)

				PTQuoteGridView.CreateDataColumn("col.ask", GetType(Decimal), Nothing,
				   DevExpress.Utils.HorzAlignment.Far,
				   ptGridColumnType.HigherLowerColorStyleAndLink,
				   ptGridFormatType.ProductPriceString,
				   False, 2, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 8)

				PTQuoteGridView.CreateDataColumn("col.chg", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				   ptGridFormatType.ProductPriceString,
				   False, 6, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 32)

				PTQuoteGridView.CreateDataColumn("col.percent.chg", GetType(String), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				   ptGridFormatType.Normal,
				   False, 13, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, Nothing, Nothing, 0)

				PTQuoteGridView.CreateDataColumn("col.high", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.HigherLowerColorStyle,
				   ptGridFormatType.ProductPriceString,
				   False, 4, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 2)

				PTQuoteGridView.CreateDataColumn("col.low", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.HigherLowerColorStyle,
				   ptGridFormatType.ProductPriceString,
				   False, 5, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 6)

				PTQuoteGridView.CreateDataColumn("col.range", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  ptGridFormatType.ProductPriceString,
				   False, 12, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 13)

				PTQuoteGridView.CreateDataColumn("col.open", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  ptGridFormatType.ProductPriceString,
				   False, 3, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 0)

				PTQuoteGridView.CreateDataColumn("col.last", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.HigherLowerColorStyle,
				 ptGridFormatType.ProductPriceString,
				   False, 7, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, 30)

				PTQuoteGridView.CreateDataColumn("col.party", GetType(String), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  ptGridFormatType.Normal,
				  False, 8, DevExpress.Utils.FormatType.None, Nothing, -1,
				  Nothing, Nothing, Nothing, Nothing)

				' Uses the format chosen above from mIncludeDateInTimeColumn.
				PTQuoteGridView.CreateDataColumn("col.time", GetType(DateTime), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  formatType,
				  False, 9, DevExpress.Utils.FormatType.None, Nothing, -1,
				  Nothing, Nothing, Nothing, 26)

				PTQuoteGridView.CreateDataColumn("col.pip.base.currency", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  ptGridFormatType.NonPriceValueString,
				  False, 10, DevExpress.Utils.FormatType.None, Nothing, -1,
				  Nothing, Nothing, Nothing, 12)

				PTQuoteGridView.CreateDataColumn("col.pip.dollar", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  ptGridFormatType.DecimalFormatFixed,
				  False, 11, DevExpress.Utils.FormatType.None, Nothing, -1,
				  Nothing, "2", Nothing, 12)

				PTQuoteGridView.CreateDataColumn("col.high.low.mid", GetType(Decimal), Nothing,
					DevExpress.Utils.HorzAlignment.Far,
					ptGridColumnType.Normal,
				  ptGridFormatType.ProductPriceString,
				  False, 18, DevExpress.Utils.FormatType.None, Nothing, -1,
				  Nothing, "col.cross.rate", Nothing, 0)

				' Interest Cost of Carry
				PTQuoteGridView.CreateDataColumn("col.int.long.percentage", GetType(String), Nothing,
												 DevExpress.Utils.HorzAlignment.Far,
												 ptGridColumnType.Normal,
												 ptGridFormatType.Normal,
												 False, 14, DevExpress.Utils.FormatType.None, Nothing, -1,
												 Nothing, Nothing, Nothing, Nothing)

				PTQuoteGridView.CreateDataColumn("col.int.long.base.currency", GetType(Decimal), Nothing,
												 HorzAlignment.Far,
												 ptGridColumnType.Normal,
												 ptGridFormatType.Normal,
												 False, 15, DevExpress.Utils.FormatType.DateTime, "G", -1,
												 Nothing, Nothing, Nothing, Nothing)

				PTQuoteGridView.CreateDataColumn("col.int.short.percentage", GetType(String), Nothing,
					DevExpress.Utils.HorzAlignment.Far,
					ptGridColumnType.Normal,
				  ptGridFormatType.Normal,
				  False, 16, DevExpress.Utils.FormatType.None, Nothing, -1,
				  Nothing, Nothing, Nothing, Nothing)

				PTQuoteGridView.CreateDataColumn("col.int.short.base.currency", GetType(Decimal), Nothing,
												 HorzAlignment.Far,
												 ptGridColumnType.Normal,
												 ptGridFormatType.Normal,
												 False, 17, DevExpress.Utils.FormatType.DateTime, "G", -1,
												 Nothing, Nothing, Nothing, Nothing)

				PTQuoteGridView.CreateDataColumn("col.spread", GetType(Decimal), Nothing,
				  DevExpress.Utils.HorzAlignment.Far,
				  ptGridColumnType.Normal,
				  ptGridFormatType.ProductPriceString,
				   False, -1, DevExpress.Utils.FormatType.None, Nothing, -1,
				   Nothing, "col.cross.rate", Nothing, Nothing)

				' Must run after all CreateDataColumn calls so the layout covers every column.
				PTQuoteGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)

			End If

		End Sub

		Protected Overrides Sub OnShown(ByVal e As EventArgs)
			MyBase.OnShown(e)
		End Sub

		''' <summary>
		''' Rebuilds one grid row from a single price snapshot. A Nothing argument is ignored.
		''' </summary>
		Protected Sub UpdateRowsWithPrice(ByRef companyPrice As ICompanyPrices)

			If companyPrice Is Nothing Then
				Exit Sub
			End If

			Dim Prices As IPrices = companyPrice.Prices
			Dim symbolName As String = Prices.Symbol
			Dim decimalPlaces As Decimal = ApplicationModel.GetSymbolDecimalPlaces(symbolName)
			Dim lastPrice As Double = Prices.PriceData(PriceValueTypes.ptPrice_Price)
			' Spot amount and long/short interest rates all come from the first settings model, so
			' companyPrice must carry at least one.
			Dim spotRate As Double = companyPrice.SettingsModels(0).GetSAMData(SAMDataValues.SAM_Spot)
			Dim longInterestPercentage As Double = companyPrice.SettingsModels(0).GetSAMData(SAMDataValues.SAM_LongInterest)
			Dim shortInterestPercentage As Double = companyPrice.SettingsModels(0).GetSAMData(SAMDataValues.SAM_ShortInterest)

			' Two rows go to MergeData: crossRateRow holds only the long symbol name that
			' identifies the grid row, and pricesRow holds the values to write into it.
			Dim crossRateRow As New PTGridRow
			crossRateRow.Add("col.cross.rate", Prices.SymbolLongName)
			Dim pricesRow As New PTGridRow
			pricesRow.Add("symID", companyPrice.Symbol.ID)
			pricesRow.Add("col.bid", companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Bid))
			pricesRow.Add("col.ask", companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Ask))
			' Absolute difference keeps the spread non-negative. For example, bid 1.1050 and ask
			' 1.1052 give 0.0002 either way round.
			pricesRow.Add("col.spread", Math.Abs(companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Ask) - companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Bid)))
			pricesRow.Add("col.open", companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Open))
			pricesRow.Add("col.high", companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_High))
			pricesRow.Add("col.low", companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Low))
			pricesRow.Add("col.last", companyPrice.Prices.PriceData(PriceValueTypes.ptPrice_Price))
			pricesRow.Add("col.chg", companyPrice.Prices.CalcData(CalcValueTypes.ptPrice_Chg))
			pricesRow.Add("col.range", companyPrice.Prices.CalcData(CalcValueTypes.ptPrice_Range))
			pricesRow.Add("col.high.low.mid", companyPrice.Prices.CalcData(CalcValueTypes.ptPrice_Avg))
			' The % in the format string multiplies by 100, so a calculated 0.0125 displays as
			' "1.25 %".
			pricesRow.Add("col.percent.chg", Microsoft.VisualBasic.Format(companyPrice.Prices.CalcData(CalcValueTypes.ptPrice_PC), "0.00 %"))
			pricesRow.Add("col.time", companyPrice.Prices.TradeDate)
			pricesRow.Add("col.party", Prices.BankName)

			' PIP value in both USD and the current base currency
			Dim calcDate As DateTime = GetExchangeRateDate()
			Dim currencyCode As String = mApplication.BaseCurrency
			' Pip value in the configured base currency, followed by the same value in USD for the
			' next column.
			pricesRow.Add("col.pip.base.currency", mApplication.GetPipValue(symbolName, currencyCode, calcDate, mIsHistoricalData))
			pricesRow.Add("col.pip.dollar", mApplication.GetPipValue(symbolName, "USD", calcDate, mIsHistoricalData))

			'Interests on cost of carry 
			pricesRow.Add("col.int.long.percentage", Microsoft.VisualBasic.Format(longInterestPercentage / 100, "0.00 %"))
			pricesRow.Add("col.int.short.percentage", Microsoft.VisualBasic.Format(shortInterestPercentage / 100, "0.00 %"))
			' Plug in the source currency code in GetExchangerate(primay asset currency) to get the cross rate
			Dim crossRate As Double = mApplication.GetExchangeRate(Prices.Symbol, currencyCode, calcDate, mIsHistoricalData)
			' Daily carry in base currency = spot × rate/100 × cross rate × last price / 365,
			' rounded to a whole number with Math.Round's default banker's rounding. For example,
			' spot 100000, long rate 2.5, cross rate 1 and last 1.2 give 3000/365 ≈ 8.22, which
			' becomes 8.
			pricesRow.Add("col.int.long.base.currency", Math.Round((spotRate * longInterestPercentage / 100 * crossRate * lastPrice) / 365, 0))
			pricesRow.Add("col.int.short.base.currency", Math.Round((spotRate * shortInterestPercentage / 100 * crossRate * lastPrice) / 365, 0))

			'****************************************************************************
			' update grid and make sure visible
			'****************************************************************************
			PTQuoteGridView.MergeData(crossRateRow, pricesRow, Nothing, False)
			' Undoes the hide done in OnWorkspaceLoad once real data is in the grid.
			If Not PTQuoteGrid.Visible Then
				PTQuoteGrid.Visible = True
			End If

		End Sub

		''' <summary>
		''' Defaults to the server's current time. Subclasses override it to price pips and carry at
		''' another date, together with mIsHistoricalData.
		''' </summary>
		Protected Overridable Function GetExchangeRateDate() As DateTime
			Return mApplication.GetServerTime()
		End Function

		Private Sub PtGrid_OnChanged()
			Me.NotifyWorkspaceChanged()
		End Sub

		''' <summary>
		''' Opens a trade order for the clicked row's symbol, but only for users allowed to trade
		''' cash. Rows with empty cross-rate text are ignored.
		''' </summary>
		Private Sub PtGrid_OnLinkClick(ByVal sender As Object, ByVal e As LinkCellEventArgs) Handles PTQuoteGridView.LinkCellClicked
			If PTUser.currentUser.AllowCashTrading Then
				Dim symbol As String = PTQuoteGridView.GetRowCellDisplayText(e.rowHandle, "col.cross.rate")
				If symbol.Length <> 0 Then
					' Turns the displayed long name into the short symbol that the order form
					' expects.
					symbol = ApplicationModel.SymbolShortName(ApplicationModel.SymbolShortName(symbol))
					With Main.mainForm.GetOrderForm()
						' Opens a plain trade with no quantity, price or option type preset.
						.InitializeForm(PTOrderOperationType.ptOp_Trade, symbol, 0, Nothing, fxbOptionType.fxbNone, 0, "")
						.DisplayForm()
					End With
				End If
			End If
		End Sub

		''' <summary>
		''' Adds a separator only when the menu already has items, so the menu never starts with
		''' one. The Tag keeps the resource key alongside the localized caption.
		''' </summary>
		Protected Sub AddAlertMenuItem(ByRef grid As PTGridDEView, ByVal onClick As EventHandler)
			If grid.ContextMenu.Items.Count > 0 Then
				grid.ContextMenu.Items.Add("-")
			End If
			Dim alertItem As New ToolStripMenuItem(mStrings.GetValue("menu.add.alert"), Nothing, onClick)
			grid.ContextMenu.Items.Add(alertItem)
			alertItem.Tag = "menu.add.alert"
		End Sub

		''' <summary>
		''' OnBeforeAddAlert must be implemented
		''' </summary>
		Protected Sub AlertItem_Click(ByVal sender As Object, ByVal e As EventArgs)
			' The closing handler is attached before the dialog appears, so every way of closing
			' it reaches OnPriceAlertDialogClosing. If no handler is subscribed to
			' OnBeforeAddAlert, RaiseEvent does nothing and the dialog opens with a default
			' PTPriceAlert. Any exception, including one thrown by a subscriber, is shown as an
			' error message instead of propagating.
			Try
				Dim f As New PTFormAlert(False, False)
				f.Alert = New PTPriceAlert()
				AddHandler f.FormClosing, AddressOf OnPriceAlertDialogClosing
				RaiseEvent OnBeforeAddAlert(sender, f.Alert)
				f.ShowNonModalOnTop()
			Catch ex As Exception
				mMsgBox.ErrorMsg(ex)
			End Try
		End Sub

		''' <summary>
		''' Saves the alert only when the dialog closed with OK. It then hands the full workspace
		''' alert list to the alert manager so the manager works from the current set.
		''' </summary>
		Private Sub OnPriceAlertDialogClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
			Try
				Dim f As PTFormAlert = CType(sender, PTFormAlert)
				If f.DialogResult = DialogResult.OK Then
					Main.workspace.priceAlerts.Add(f.Alert)
					mApplication.priceAlertMger.Update(Main.workspace.priceAlerts.items)
				End If
			Catch ex As Exception
				mMsgBox.ErrorMsg(ex)
			End Try
		End Sub

		''' <summary>
		''' Adds a parent chart item with no click handler of its own. Each child's Tag holds its
		''' resource key, which ShowChartMenuItem_Click passes to PTChartManager.LaunchChart to
		''' choose the chart interval, so a new interval needs a matching Tag.
		''' </summary>
		Protected Sub AddShowChartMenuItem()
			' Add menu item for latest chart
			Dim showChartItem As New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.titlecase"), Nothing)
			PTQuoteGridView.ContextMenu.Items.Add(showChartItem)
			showChartItem.Tag = "menu.show.chart.titlecase"
			Dim itmDropDown As New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.ticks.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.ticks.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.one.minute.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.one.minute.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.two.minutes.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.two.minutes.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.five.minutes.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.five.minutes.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.fifteen.minutes.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.fifteen.minutes.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.thirty.minutes.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.thirty.minutes.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.sixty.minutes.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.sixty.minutes.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.daily.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.daily.titlecase"
			itmDropDown = New ToolStripMenuItem(mStrings.GetValue("menu.show.chart.monthly.titlecase"), Nothing, New EventHandler(AddressOf ShowChartMenuItem_Click))
			showChartItem.DropDownItems.Add(itmDropDown)
			itmDropDown.Tag = "menu.show.chart.monthly.titlecase"
		End Sub

		''' <summary>
		''' Launches a chart for the focused row's symbol at the interval named by the clicked
		''' item's Tag.
		''' </summary>
		Private Sub ShowChartMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
			' Integer.MinValue is the DevExpress invalid row handle, meaning no row is focused, so
			' there is no symbol to read.
			If Me.PTQuoteGridView.FocusedRowHandle = Integer.MinValue Then
				' got an exception here - just make sure we ignore out of range 
				Exit Sub
			End If
			Dim symbol As String = ApplicationModel.SymbolShortName(PTQuoteGridView.GetRowCellDisplayText(Me.PTQuoteGridView.FocusedRowHandle, "col.cross.rate"))
			' Only the drop-down children are wired to this handler, so the sender is a
			' ToolStripMenuItem. Items without a Tag launch nothing.
			Dim itemClicked As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
			If Not itemClicked Is Nothing AndAlso Not itemClicked.Tag Is Nothing Then
				PTChartManager.LaunchChart(symbol, CType(itemClicked.Tag, String))
			End If
		End Sub

		''' <summary>
		''' For each data row, builds a row holding only its cross-rate text and hands it to
		''' ClearColumnData, the same key that UpdateRowsWithPrice merges on.
		''' </summary>
		Protected Overridable Sub ClearGrid()
			For rowindex As Integer = 0 To PTQuoteGridView.DataRowCount - 1
				Dim Row As New PTGridRow
				Row("col.cross.rate") = PTQuoteGridView.GetRowCellDisplayText(rowindex, "col.cross.rate")
				PTQuoteGridView.ClearColumnData(Row)
			Next
		End Sub

		''' <summary>
		''' Re-fits column widths after a row is removed, since the remaining rows may need narrower
		''' columns.
		''' </summary>
		Private Sub PTQuoteGridView_RowDeleted(sender As Object, e As EventArgs) Handles PTQuoteGridView.RowDeleted
			PTQuoteGridView.BestFitColumns()
		End Sub

	End Class

End Namespace
