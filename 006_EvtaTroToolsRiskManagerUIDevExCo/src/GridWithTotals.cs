using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    /// <summary>
    /// A positions grid whose rows end with the totals of its table.
    /// </summary>
    public class GridWithTotals : PTGridControl
    {
        public static object PrepareDataSourceRows(PositionsTableView view)
        {
            var rows = new List<PositionsTableRow>(view.TableData.Rows);
            rows.AddRange(new[] { view.ActualTotal, view.SimulatedTotal, view.CombinedTotal }.Where(t => t != null));
            return rows;
        }
    }

    /// <summary>
    /// Shows the totals rows in the totals colour (the header colour when none is set), named in
    /// the Type column by TotalCaptions (actual, simulated, combined); with GridColumns set, totals
    /// show only those columns.
    /// </summary>
    public class GridWithTotalsView : PTToolGridView
    {
        public PositionsTableRow TotalActual { get; set; }

        public PositionsTableRow TotalSimulated { get; set; }

        public PositionsTableRow TotalCombined { get; set; }

        public Color TotalsBackColor { get; set; }

        public GridColumn[] GridColumns { get; set; }

        public string[] TotalCaptions { get; set; }

        private int TotalIndex(int rowHandle)
        {
            object row = GetRow(rowHandle);
            return row == null ? -1 : System.Array.IndexOf(new object[] { TotalActual, TotalSimulated, TotalCombined }, row);
        }

        protected override AppearanceObject RaiseGetRowCellStyle(int rowHandle, GridColumn column, GridRowCellState state, AppearanceObject appearance)
        {
            appearance = base.RaiseGetRowCellStyle(rowHandle, column, state, appearance);
            if (TotalIndex(rowHandle) >= 0)
                appearance.BackColor = TotalsBackColor.IsEmpty ? Appearance.HeaderPanel.BackColor : TotalsBackColor;
            return appearance;
        }

        protected override void RaiseCustomColumnDisplayText(CustomColumnDisplayTextEventArgs e)
        {
            base.RaiseCustomColumnDisplayText(e);
            int total = TotalIndex(e.RowHandle);
            if (total < 0)
                return;
            if (GridColumns != null && !GridColumns.Contains(e.Column))
                e.DisplayText = string.Empty;
            if (e.Column.FieldName == "Type" && TotalCaptions != null)
                e.DisplayText = TotalCaptions[total];
        }
    }

    public partial class RiskManagerGrid
    {
        /// <summary>The names of the actual, simulated and combined totals rows.</summary>
        public string[] TotalCaptions
        {
            set { gridView.TotalCaptions = value; }
        }
    }

    /// <summary>
    /// The grid of simulated positions: editable, reporting each edited cell.
    /// </summary>
    public class EditableRiskManagerGrid : RiskManagerGrid
    {
        public event CellValueChangedEventHandler CellValueChanged
        {
            add { GridView.CellValueChanged += value; }
            remove { GridView.CellValueChanged -= value; }
        }

        public new void Setup()
        {
            base.Setup();
            GridView.OptionsBehavior.Editable = true;
        }
    }
}
