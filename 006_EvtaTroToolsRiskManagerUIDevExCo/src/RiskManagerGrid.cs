using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.DXErrorProvider;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.Data;
using EvtaTro.Tools.RiskManager.View.Utils;
using EvtaTro.Tools.RiskManager.View.ViewModel;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using FormatHelper = EvtaTro.Tools.Common.UI.Helpers.FormatHelper;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    /// <summary>
    /// Risk Manager positions table control.
    /// </summary>
    [ToolboxItem(true)]
    public partial class RiskManagerGrid : UserControl
    {
        #region Data

        /// <summary>
        /// Data source.
        /// </summary>
        private PositionsTableView m_DataSource;

        /// <summary>
        /// Required data source provider.
        /// </summary>
        private IPositionsTableInfoProvider m_PositionsTableInfoProvider;

        /// <summary>
        /// The grid helper.
        /// </summary>
        private GridHelper m_GridHelper;

        /// <summary>
        /// The window style.
        /// </summary>
        private WindowStyle m_WindowStyle;

        /// <summary>
        /// The date picker style.
        /// </summary>
        private DatePickerStyle m_DatePickerStyle;

        /// <summary>
        /// Language service.
        /// </summary>
        private ILanguageService m_languageService;

        #endregion

        #region Events

        /// <summary>
        /// Symbol double-click.
        /// </summary>
        public event EventHandler<SymbolDoubleClickEventArgs> SymbolDoubleClick;

        #endregion

        #region Construction

        /// <summary>
        /// Default constructor.
        /// </summary>
        public RiskManagerGrid()
        {
            InitializeComponent();
            // Every column must be tagged before anything reads Tag. GetColumn and
            // gridView_CustomColumnDisplayText cast Tag straight to PositionsTableColumns, so a
            // column added without a tag here would fail at that cast.
            TagColumns();
            m_GridHelper = new GridHelper(gridView);
            gridView.RowCellStyle += gridView_RowCellStyle;
        }

        #endregion

        #region Public Props

        /// <summary>
        /// The language service to use.
        /// </summary>
        public ILanguageService LanguageService
        {
            // The getter is private, so outside code can set the language service but cannot read
            // it back.
            private get
            {
                return m_languageService;
            }
            set
            {
                m_languageService = value;
                // Setting the service applies the captions at once and subscribes to culture
                // changes. Dispose unsubscribes, so the service does not keep the control alive.
                SetLocalization();
            }
        }

        /// <summary>
        /// The data source to use.
        /// </summary>
        public PositionsTableView DataSource
        {
            set
            {
                m_DataSource = value;
                BindToDataSource();
                // Columns are auto-sized after every rebind, so widths fit the new content.
                m_GridHelper.AutoSizeColumns();
            }
        }

        /// <summary>
        /// The required data source provider to use.
        /// </summary>
        public IPositionsTableInfoProvider PositionsTableInfoProvider
        {
            set
            {
                m_PositionsTableInfoProvider = value;
                // The default editors are set up first and the virtual custom setup second, so an
                // override in a derived grid can replace what the defaults set.
                SetupDefaultColumnEditors();
                SetupCustomColumnEditors();
            }
        }

        /// <summary>
        /// Is the highlighting of the grid row when cursor hovers over it? 
        /// </summary>
        public bool IsHotTrackingEnabled
        {
            set
            {
                m_GridHelper.IsHotTrackingEnabled = value;
            }
        }

        /// <summary></summary>
        public RepositoryItemLookUpEdit TenorLookUpEditRepositoryItem
        {
            get { return repositoryItemLookUpEditTenor; }
        }

        /// <summary></summary>
        public RepositoryItemDateEdit TenorDateEditRepositoryItem
        {
            get { return repositoryItemDateEditTenor; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Setup grid.
        /// </summary>
        public void Setup()
        {
            try
            {
                m_GridHelper.SetupGrid();
                SetupGridColumns(m_GridHelper);
                // The row indicator is switched on after SetupGrid, so it is on whatever SetupGrid
                // sets.
                gridView.OptionsView.ShowIndicator = true;
                // The double-click handler is attached in Setup, not in the constructor, so
                // SymbolDoubleClick is only raised once Setup has run.
                gridView.DoubleClick += gridView_DoubleClick;
            }
            catch (Exception e)
            {
                // Setup failures are logged and swallowed, so the control stays usable with
                // whatever setup finished before the failure.
                LoggingService.Instance.Log(e);
            }
        }

        /// <summary>
        /// Enable sorting by clicking column heading.
        /// </summary>
        public void EnableSorting()
        {
            m_GridHelper.EnableSorting();
        }

        public void ResetStyle(CommonStyle commonStyle)
        {
            // ResetStyle does nothing while the grid helper is missing.
            if (m_GridHelper == null)
                return;
            m_GridHelper.ResetStyle(commonStyle);
            // The window and date picker styles must be stored before the loop, because
            // ApplyEditorStyle reads them for every repository item.
            m_WindowStyle = commonStyle.styles.window;
            m_DatePickerStyle = commonStyle.styles.datePicker;
            // Every repository item registered with the grid is restyled, including editors that
            // no column currently uses.
            foreach (RepositoryItem repItem in gridPositions.RepositoryItems)
            {
                ApplyEditorStyle(repItem);
            }
        }

        #endregion

        #region Protected Props

        /// <summary>
        /// Grid view.
        /// </summary>
        protected GridWithTotalsView GridView
        {
            get { return gridView; }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Bind the grid to its data source.
        /// </summary>
        protected virtual void BindToDataSource()
        {
            // The totals are handed to the view before the rows are rebound, so the totals area
            // and the rows describe the same data source.
            gridView.TotalActual = m_DataSource.ActualTotal;
            gridView.TotalCombined = m_DataSource.CombinedTotal;
            gridView.TotalSimulated = m_DataSource.SimulatedTotal;

            // The grid is bound to rows prepared by GridWithTotals, not to the table view object
            // itself.
            gridPositions.DataSource = GridWithTotals.PrepareDataSourceRows(m_DataSource);
            SortPositions();
        }

        /// <summary>
        /// Get a column in the grid by tag.
        /// </summary>
        /// <param name="column">The column tag to search for.</param>
        /// <returns>The corresponding GridColumn object.</returns>
        protected GridColumn GetColumn(PositionsTableColumns column)
        {
            foreach (GridColumn col in GridView.Columns)
            {
                // This cast assumes every column in the view carries a PositionsTableColumns tag,
                // as TagColumns sets. A column with no tag or another kind of tag fails here.
                if ((PositionsTableColumns)col.Tag == column)
                    return col;
            }

            // The lookup throws rather than returning null, so callers such as SortPositions stop
            // on the first sorted column that has no matching grid column.
            throw new ApplicationException(LanguageService.GetString("message.columnnotfound.sentencecase") + column);
        }

        /// <summary>
        /// Set up a grid column with a fixed data source.
        /// </summary>
        /// <param name="column">The column to set up.</param>
        /// <param name="dataSource">The data source to use.</param>
        /// <param name="displayMember">The name of the display member property.</param>
        /// <param name="valueMember">The name of the value member property.</param>
        protected void SetupLookUpColumnEdit(GridColumn column, object dataSource, String displayMember, String valueMember)
        {
            RepositoryItemLookUpEdit edit = column.ColumnEdit as RepositoryItemLookUpEdit;

            SetupLookUpColumnEdit(edit, column.Width, dataSource, displayMember, valueMember);
        }

        /// <summary>
        /// Set up a grid column with a fixed data source.
        /// </summary>
        /// <param name="edit">The reository item edit to set up.</param>
        /// <param name="colWidth">Width of parent column. Used for adjusting max popup width of editor.</param>
        /// <param name="dataSource">The data source to use.</param>
        /// <param name="displayMember">The name of the display member property.</param>
        /// <param name="valueMember">The name of the value member property.</param>
        protected void SetupLookUpColumnEdit(RepositoryItemLookUpEdit edit, int colWidth, object dataSource, String displayMember, String valueMember)
        {
            if (edit != null)
            {
                // The editable grid drops Forward from the type choices. Only a
                // LookUpEditItem<Types> array is filtered, and the result is a List rather than
                // the array that came in.
                if (this is EditableRiskManagerGrid && dataSource is LookUpEditItem<Types>[])
                {
                    //block forward type from editable grid 
                    dataSource = ((LookUpEditItem<Types>[])dataSource).Where(t => t.Value != Types.Forward).ToList();
                }
                edit.DisplayMember = displayMember;
                edit.ValueMember = valueMember;
                edit.DataSource = dataSource;

                LookUpEditBindingHelper.FinishSetupLookUpEdit(edit);
                // The popup's minimum width follows the parent column's width, so the drop-down is
                // never narrower than its column.
                LookUpEditBindingHelper.AdjustPopupFormMinSize(edit, colWidth, 0);
                edit.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup;
            }
        }

        /// <summary>
        /// Set up customised column editors.
        /// </summary>
        protected virtual void SetupCustomColumnEditors()
        {
            // Should be overridden in derived class if there's any specialised setup to do.
        }

        /// <summary>
        /// Set up default simulated tenors.
        /// </summary>
        protected void SetupDefaultTenors()
        {
            if (m_PositionsTableInfoProvider == null)
                return;

            m_PositionsTableInfoProvider.CreateSimulatedTenors();

            // Tenor choices go to the look-up editor only in the editable grid.
            // CreateSimulatedTenors above still runs for every grid that has a provider.
            if (this is EditableRiskManagerGrid && m_PositionsTableInfoProvider.Tenors != null)
            {
                // Set up simulated position tenors (excludes "actual" tenors).
                SetupLookUpColumnEdit(repositoryItemLookUpEditTenor, gridColumnTenor.Width, m_PositionsTableInfoProvider.Tenors);
            }
        }

        /// <summary>
        /// Setup default grid column editors for editable grid.
        /// </summary>
        protected void SetupDefaultColumnEditors()
        {
            if (m_PositionsTableInfoProvider == null)
                return;

            SetupLookUpColumnEdit(gridColumnBS, m_PositionsTableInfoProvider.BuySellItems);

            SetupLookUpColumnEdit(gridColumnSymbol, m_PositionsTableInfoProvider.GridSymbols);

            // Set up simulated position tenors.
            SetupDefaultTenors();

            SetupLookUpColumnEdit(gridColumnType, m_PositionsTableInfoProvider.TypesItems);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Handle grid double-click event (raise symbol double-click event).
        /// </summary>
        /// <param name="sender">Event source.</param>
        /// <param name="e">Event arguments.</param>
        private void gridView_DoubleClick(Object sender, EventArgs e)
        {
            if (SymbolDoubleClick != null)
            {
                // This handler casts the event arguments to MouseEventArgs and reads X and Y from
                // them, as coordinates for CalcHitInfo.
                MouseEventArgs mouseArgs = (MouseEventArgs)e;
                GridHitInfo hitInfo = gridView.CalcHitInfo(new Point(mouseArgs.X, mouseArgs.Y));

                // Only a double-click on a data cell of the symbol column raises the event. Clicks
                // on headers, the indicator or other columns do nothing.
                if (hitInfo.InRowCell && hitInfo.Column == gridColumnSymbol)
                {
                    PositionsTableRow rowData = gridView.GetRow(hitInfo.RowHandle) as PositionsTableRow;

                    if (rowData != null && rowData.Symbol != null)
                    {
                        // Symbol is nullable. Rows without a symbol, such as blanked totals rows,
                        // are filtered out above, so this cast to int always has a value.
                        SymbolDoubleClick(this, new SymbolDoubleClickEventArgs((int)rowData.Symbol));
                    }
                }
            }
        }

        /// <summary>
        /// Set up a grid column with a fixed data source.
        /// </summary>
        /// <param name="column">The column to set up.</param>
        /// <param name="dataSource">The data source to use.</param>
        private void SetupLookUpColumnEdit(GridColumn column, object dataSource)
        {
            SetupLookUpColumnEdit(column, dataSource, "DisplayText", "Value");
        }

        /// <summary>
        /// Set up a grid column with a fixed data source.
        /// </summary>
        /// <param name="edit">The reository item edit to set up.</param>
        /// <param name="colWidth">Width of parent column. Used for adjusting max popup width of editor.</param>
        /// <param name="dataSource">The data source to use.</param>
        private void SetupLookUpColumnEdit(RepositoryItemLookUpEdit edit, int colWidth, object dataSource)
        {
            SetupLookUpColumnEdit(edit, colWidth, dataSource, "DisplayText", "Value");
        }

        /// <summary>
        /// Set up the default positions grid sorting if applicable.
        /// </summary>
        private void SortPositions()
        {
            // With no sorted columns in the table data, whatever sort the view already has is
            // kept, not cleared.
            if (m_DataSource.TableData.SortedColumns.Count == 0)
                return;

            try
            {
                // BeginSort and EndSort batch the clear and the re-adds into one re-sort instead
                // of one per column.
                gridView.BeginSort();
                gridView.ClearSorting();

                foreach (PositionsTableColumns column in m_DataSource.TableData.SortedColumns)
                {
                    GridColumn gridColumn = GetColumn(column);
                    // Sorted columns are applied in the order the table data lists them, and all
                    // of them ascending.
                    gridView.SortInfo.Add(gridColumn, ColumnSortOrder.Ascending);
                }
            }
            finally
            {
                // EndSort sits in finally, so the view leaves batch mode even when GetColumn
                // throws partway through the sorted columns.
                gridView.EndSort();
            }
        }

        /// <summary>
        /// Do localization.
        /// </summary>
        private void SetLocalization()
        {
            // With no language service set, nothing is localized and no handler is attached.
            if (LanguageService == null)
                return;

            UpdateGridColumns();

            m_languageService.CultureChanged += LanguageService_CultureChanged;
        }

        /// <summary>
        /// Culture change event handler.
        /// </summary>
        private void LanguageService_CultureChanged(object sender, EventArgs e)
        {
            // On a culture change, tenors are rebuilt first, then the captions and tenor format,
            // then the type and buy/sell texts. ApplyCulture on the service runs last.
            SetupDefaultTenors();
            UpdateGridColumns();
            UpdateTypeItems();
            UpdateBuySellItems();
            LanguageService.ApplyCulture();
        }

        /// <summary>
        /// Update the grid columns with localized strings.
        /// </summary>
        private void UpdateGridColumns()
        {
            if (LanguageService != null)
            {
                gridColumnVega.Caption = LanguageService.GetString("col.vega");
                gridColumnType.Caption = LanguageService.GetString("col.type");
                gridColumnTheta.Caption = LanguageService.GetString("col.theta");
                gridColumnSymbol.Caption = LanguageService.GetString("lbl.symbol.titlecase");
                gridColumnStrike.Caption = LanguageService.GetString("lbl.strike");
                gridColumnQty.Caption = LanguageService.GetString("col.quantity");
                gridColumnPremium.Caption = LanguageService.GetString("col.premium");
                gridColumnPL.Caption = LanguageService.GetString("col.profit.loss.abbr");
                gridColumnOffset.Caption = LanguageService.GetString("col.offset");
                gridColumnTenor.Caption = LanguageService.GetString("lbl.expiry");
                gridColumnIntrinsic.Caption = LanguageService.GetString("col.intrinsic");
                gridColumnGamma.Caption = LanguageService.GetString("col.gamma");
                gridColumnFilled.Caption = LanguageService.GetString("col.filled");
                gridColumnDelta.Caption = LanguageService.GetString("col.delta");
                gridColumnBS.Caption = LanguageService.GetString("label.bs.titlecase");

                // The tenor format is refreshed together with the captions, so a culture change
                // updates both the date pattern and the headers.
                SetupTenorFormatting();
            }
        }

        private void SetupTenorFormatting()
        {
            // The tenor column shows dates with a pattern taken from the language strings,
            // formatted through the current culture.
            String format = LanguageService.GetString("other.format.option.sheet.date.pattern");
            CultureInfo cultureInfo = LanguageService.CurrentCulture;
            gridColumnTenor.DisplayFormat.FormatString = format;
            gridColumnTenor.DisplayFormat.Format = cultureInfo;
            // Only the editable grid uses the date editor for tenors, so only that grid gets the
            // editor's format set to match.
            if (this is EditableRiskManagerGrid)
            {
                EvtaTro.Tools.Common.UI.DevEx.Helpers.FormatHelper.SetDateEditFormat(TenorDateEditRepositoryItem, format, cultureInfo);
            }
        }

        /// <summary>
        /// Update the Buy/Sell grid column.
        /// </summary>
        private void UpdateBuySellItems()
        {
            if (LanguageService != null)
            {
                // Items are relabelled in place and then rebound to the editor, so the look-up
                // shows the new text without building a new list.
                if (m_PositionsTableInfoProvider?.BuySellItems != null)
                {
                    foreach (LookUpEditItem<BuySell> item in m_PositionsTableInfoProvider.BuySellItems)
                    {
                        // Values other than those listed keep their current display text.
                        switch (item.Value)
                        {
                            case BuySell.Buy:
                                item.DisplayText = LanguageService.GetString("lbl.order.buy");
                                break;
                            case BuySell.Sell:
                                item.DisplayText = LanguageService.GetString("lbl.order.sell");
                                break;
                        }
                    }
                    // Rebinding goes through the shared setup, so the popup sizing follows the
                    // new, possibly longer, text.
                    SetupLookUpColumnEdit(gridColumnBS, m_PositionsTableInfoProvider.BuySellItems);
                }
            }
        }

        /// <summary>
        /// Update the Type grid column.
        /// </summary>
        private void UpdateTypeItems()
        {
            if (LanguageService != null)
            {
                if (m_PositionsTableInfoProvider?.TypesItems != null)
                {
                    foreach (LookUpEditItem<Types> item in m_PositionsTableInfoProvider.TypesItems)
                    {
                        switch (item.Value)
                        {
                            case Types.Call:
                                item.DisplayText = LanguageService.GetString("lbl.order.type.call");
                                break;
                            case Types.Cash:
                                item.DisplayText = LanguageService.GetString("lbl.order.type.cash");
                                break;
                            case Types.Put:
                                item.DisplayText = LanguageService.GetString("lbl.order.type.put");
                                break;
                            case Types.Forward:
                                item.DisplayText = LanguageService.GetString("lbl.order.type.forward");
                                break;
                        }
                    }
                    // In the editable grid this rebinding filters Forward out again, through the
                    // shared setup.
                    SetupLookUpColumnEdit(gridColumnType, m_PositionsTableInfoProvider.TypesItems);
                }
            }
        }

        /// <summary>
        /// Set tags to columns.
        /// </summary>
        private void TagColumns()
        {
            gridColumnBS.Tag = PositionsTableColumns.BS;
            gridColumnDelta.Tag = PositionsTableColumns.Delta;
            gridColumnFilled.Tag = PositionsTableColumns.Filled;
            gridColumnGamma.Tag = PositionsTableColumns.Gamma;
            gridColumnIntrinsic.Tag = PositionsTableColumns.Intrinsic;
            gridColumnTenor.Tag = PositionsTableColumns.Tenor;
            gridColumnOffset.Tag = PositionsTableColumns.Offset;
            gridColumnPL.Tag = PositionsTableColumns.PL;
            gridColumnPremium.Tag = PositionsTableColumns.Premium;
            gridColumnQty.Tag = PositionsTableColumns.Quantity;
            gridColumnStrike.Tag = PositionsTableColumns.Strike;
            gridColumnSymbol.Tag = PositionsTableColumns.Symbol;
            gridColumnTheta.Tag = PositionsTableColumns.Theta;
            gridColumnType.Tag = PositionsTableColumns.Type;
            gridColumnVega.Tag = PositionsTableColumns.Vega;
        }

        /// <summary>
        /// Setup grid columns.
        /// </summary>
        /// <param name="gridHelper"></param>
        private void SetupGridColumns(GridHelper gridHelper)
        {
            // Only the numeric columns get a regular format here. The symbol, tenor, side and type
            // columns rely on their editors and on the display-text handler.
            gridHelper.SetupRegularGridColumn(gridColumnStrike, PositionsGridFormatInfo.StrikeFormat);
            gridHelper.SetupRegularGridColumn(gridColumnQty, PositionsGridFormatInfo.QuantityFormat);
            gridHelper.SetupRegularGridColumn(gridColumnFilled, PositionsGridFormatInfo.FilledFormat);
            gridHelper.SetupRegularGridColumn(gridColumnOffset, PositionsGridFormatInfo.OffsetFormat);
            gridHelper.SetupRegularGridColumn(gridColumnDelta, PositionsGridFormatInfo.DeltaFormat);
            gridHelper.SetupRegularGridColumn(gridColumnGamma, PositionsGridFormatInfo.GammaFormat);
            gridHelper.SetupRegularGridColumn(gridColumnTheta, PositionsGridFormatInfo.ThetaFormat);
            gridHelper.SetupRegularGridColumn(gridColumnVega, PositionsGridFormatInfo.VegaFormat);
            gridHelper.SetupRegularGridColumn(gridColumnPremium, PositionsGridFormatInfo.PremiumFormat);
            gridHelper.SetupRegularGridColumn(gridColumnIntrinsic, PositionsGridFormatInfo.IntrinsicFormat);
            gridHelper.SetupRegularGridColumn(gridColumnPL, PositionsGridFormatInfo.PLFormat);
        }

        /// <summary>
        /// Set style on corresponding grid editor
        /// </summary>
        /// <param name="editor"></param>
        protected void ApplyEditorStyle(RepositoryItem editor)
        {
            // ApplyEditorStyle needs the grid helper's style and the stored window style. Calling
            // it before ResetStyle has stored a window style leaves the back colour and the popup
            // styling unset.
            editor.Appearance.Font = m_GridHelper.GridStyle.fontRow.ToCLRFont();
            editor.Appearance.ForeColor = m_GridHelper.GridStyle.fontRow.foreColor.ToCLRColor();
            editor.Appearance.BackColor = m_WindowStyle.textBoxBackColor.ToCLRColor();

            // Popup editors also style their drop-down, with the window's text box font and
            // colours rather than the grid row font.
            if (editor is RepositoryItemPopupBase popupEdit)
            {
                popupEdit.AppearanceDropDown.Font = m_WindowStyle.textBoxFont.ToCLRFont();
                popupEdit.AppearanceDropDown.ForeColor = m_WindowStyle.textBoxFont.foreColor.ToCLRColor();
                popupEdit.AppearanceDropDown.BackColor = m_WindowStyle.textBoxBackColor.ToCLRColor();
            }

            if (editor is PTDevxRepositoryItemDateEdit dateEdit)
            {
                dateEdit.WindowStyle = m_WindowStyle;
                dateEdit.DatePickerStyle = m_DatePickerStyle;
            }

            if (editor is PTDevxRepositoryItemLookUpEdit lookUpEdit)
            {
                lookUpEdit.WindowStyle = m_WindowStyle;
            }
        }

        /// <summary>
        /// Handle custom column display text.
        /// </summary>
        /// <param name="sender">Event source.</param>
        /// <param name="e">Event args.</param>
        private void gridView_CustomColumnDisplayText(object sender, CustomColumnDisplayTextEventArgs e)
        {
            // The row is cast directly. Handles without a data row keep their default text.
            PositionsTableRow rowData = (PositionsTableRow)gridView.GetRow(e.RowHandle);
            if (rowData == null)
                return;
            bool isGreek = false;
            PositionsTableColumns column = (PositionsTableColumns)e.Column.Tag;

            switch (column)
            {
                case PositionsTableColumns.Offset:
                    if (e.Value != null)
                        e.DisplayText = rowData.GetOffsetString();
                    break;

                case PositionsTableColumns.Strike:
                    // Strike uses the symbol's strike decimal places. For example, 101.5 with 2
                    // places is expected to show as 101.50.
                    if (e.Value != null)
                        e.DisplayText = FormatHelper.FormatDouble((double)e.Value, rowData.SymbolStrikeDecimalPlaces);
                    break;

                case PositionsTableColumns.Filled:
                    if (e.Value != null)
                        e.DisplayText = rowData.GetFilledString();
                    break;

                case PositionsTableColumns.Delta:
                    isGreek = true;
                    // Blank out the totals row contents if there are no symbols.
                    if (rowData.Symbol == null) 
                        e.DisplayText = "";
                    break;

                case PositionsTableColumns.PL:
                    if (rowData.Symbol == null) 
                        e.DisplayText = "";
                    break;

                case PositionsTableColumns.Tenor:
                    //blank out corresponding cell if Type is not set or is Cash
                    if (rowData.Type == null || rowData.Type == Types.Cash)
                        e.DisplayText = "";
                    break;

                case PositionsTableColumns.Gamma:
                case PositionsTableColumns.Theta:
                case PositionsTableColumns.Vega:
                    isGreek = true;
                    break;
            }
            {
                // Greeks are reformatted only when some text remains, so a delta blanked above
                // stays blank.
                if (isGreek && !string.IsNullOrEmpty(e.DisplayText))
                {
                    // This cast assumes that a greek cell with text has a non-null double value.
                    var value = (double)e.Value;
                    // The greek is shown with the symbol's price decimal places only when the
                    // helper accepts the value against 100. Otherwise the default text from the
                    // column format stays.
                    if (FormatHelper.UseSymbolDecimalFormat(value, 100))
                    {
                        e.DisplayText = FormatHelper.FormatDouble(value, rowData.SymbolPriceDecimalPlaces);
                    }
                }
            }
        }

        /// <summary>
        /// Highlight cells where there is an error (from risk calc process)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gridView_RowCellStyle(object sender, RowCellStyleEventArgs e)
        {
            PositionsTableRow rowData = (PositionsTableRow)gridView.GetRow(e.RowHandle);
            if (rowData != null)
            {
                //highlight symbol, intrinsic, premium and P&L if there is a calc error
                if (e.Column == gridColumnSymbol || e.Column == gridColumnIntrinsic || e.Column == gridColumnPremium || e.Column == gridColumnPL)
                {
                    if (rowData.HasErrors)
                    {
                        e.Appearance.ForeColor = m_GridHelper.GridStyle.foreColorErrorCell.ToCLRColor();
                    }
                    else
                    {
                        // Back to normal
                        e.Appearance.ForeColor = m_GridHelper.GridStyle.fontRow.foreColor.ToCLRColor();
                    }
                }
            }
        }
        #endregion

        #region Disposal

        /// <summary>
        /// Dispose of resources.
        /// </summary>
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                if (m_languageService != null)
                {
                    // Unsubscribing keeps a longer-lived language service from holding this
                    // disposed control and calling into it on a later culture change.
                    m_languageService.CultureChanged -= this.LanguageService_CultureChanged;
                }

            }
            // The base dispose runs last, after the designer components and the handler have been
            // released.
            base.Dispose(disposing);
        }

        #endregion
    }
}
