/*
 * Shows an AnalysisTable in a DevExpress grid with one underlying column and nine value columns.
 * The constructor wraps the main view in a GridHelper, and all column formatting, styling and row
 * marking goes through it. Setup stores the language service, subscribes to culture changes and
 * formats the columns. Value captions change only when DataSource is assigned, and only once a
 * language service has been set.
 */
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    public partial class AnalysisGrid : UserControl
    {
        /// <summary>
        /// Created in the constructor around gridView, so it is non-null for the control's whole
        /// life.
        /// </summary>
        private readonly GridHelper m_GridHelper = null;
        private ILanguageService m_LanguageService;

        public AnalysisTable DataSource
        {
            set 
            {
                // A null table throws here, before any marking or caption work.
                this.gridControl.DataSource = value.Rows;

                // Exactly one row is marked, the one at the table's TargetPriceRow index; any
                // earlier marks are replaced.
                m_GridHelper.MarkedRows = new int[] { value.TargetPriceRow };
                
                // Captions are taken from the same table object, so they always describe the rows
                // just bound.
                UpdateColumnCaptions(value);
            }
        }

        public AnalysisGrid()
        {
            InitializeComponent();
           
            // Must run after InitializeComponent, because gridView is created there.
            m_GridHelper = new GridHelper(this.gridView);
        }

        public void Setup(ILanguageService LanguageService)
        {
            try
            {
                // If the service is null, the subscription is skipped and the GetString call below
                // throws. The catch logs it, so the underlying caption and its regular-column
                // setup are never applied.
                m_LanguageService = LanguageService;

                //listen on language service        
                if (m_LanguageService != null)
                {
                    m_LanguageService.CultureChanged += new EventHandler(LanguageService_CultureChanged);
                }

                m_GridHelper.SetupGrid();
                // Underlying gets caption-column setup with four decimals, and the value columns
                // get regular setup with no decimals.
                SetupColumns();
                m_GridHelper.FormatColCaption(this.gridColumnUnderlying, LanguageService.GetString("label.underlying.titlecase"));
                // Runs after SetupColumns, so it is the last setup applied to the underlying
                // column.
                m_GridHelper.SetupRegularGridColumn(this.gridColumnUnderlying, DoubleFormat.FOUR_DECIMAL);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
            }
        }

        public void SetupFormatingForUnderlying(DoubleFormat doubleFormat)
        {
            m_GridHelper.SetColumnFormating(this.gridColumnUnderlying, doubleFormat);
        }

        /// <summary>
        /// Applies the same format to all nine value columns; the underlying column keeps its own
        /// format.
        /// </summary>
        public void SetupFormating(DoubleFormat doubleFormat)
        {
            m_GridHelper.SetColumnFormating(this.gridColumnValue1, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue2, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue3, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue4, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue5, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue6, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue7, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue8, doubleFormat);
            m_GridHelper.SetColumnFormating(this.gridColumnValue9, doubleFormat);
        }

        public void UpdateColumnCaptions(AnalysisTable table)
        {
            if (m_LanguageService != null)
            {
                // Index i maps to the field name Value(i+1); for example, i = 0 gives "Value1". An
                // empty caption from the table falls back to the localized expiry label.
                for (int i = 0; i < 9; i++)
                {
                    this.gridView.Columns[GetFieldNameByIndex(i)].Caption = table.GetValueColumnCaption(i);
                    if (string.IsNullOrEmpty(this.gridView.Columns[GetFieldNameByIndex(i)].Caption))
                    {
                        this.gridView.Columns[GetFieldNameByIndex(i)].Caption =
                            m_LanguageService.GetString("lbl.expiry");
                    }
                }
            }
        }

        public void ResetStyle(Common.Services.Style.Data.CommonStyle commonStyle)
        {
            if (m_GridHelper == null)
                return;

            m_GridHelper.ResetStyle(commonStyle);
        }

        private string GetFieldNameByIndex(int index)
        {
            return string.Format("Value{0}", index + 1);
        }

        private void SetupColumns()
        {
            foreach (GridColumn gridColumn in this.gridView.Columns)
            {
                if (gridColumn == this.gridColumnUnderlying)
                {                    
                    m_GridHelper.SetupCaptionGridColumn(gridColumn, DoubleFormat.FOUR_DECIMAL);
                }
                else
                {
                    m_GridHelper.SetupRegularGridColumn(gridColumn, DoubleFormat.NO_DECIMAL);
                }
            }
        }

        private void LanguageService_CultureChanged(object sender, EventArgs e)
        {
            // Only the underlying caption is re-translated here. The value captions keep their
            // text until DataSource is assigned again.
            this.gridColumnUnderlying.Caption = m_LanguageService.GetString("label.underlying.titlecase");
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                if (m_LanguageService != null)
                {
                    // A new delegate for the same target and method is equal to the one subscribed
                    // in Setup, so this removes that subscription.
                    m_LanguageService.CultureChanged -= new EventHandler(LanguageService_CultureChanged);
                }
            }
            base.Dispose(disposing);
        }
    }
}
