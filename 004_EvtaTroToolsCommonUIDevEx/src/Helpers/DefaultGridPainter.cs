using System;
using System.Drawing;
using DevExpress.XtraGrid.Columns;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Marked rows are drawn bold; no cell is coloured.
    /// </summary>
    public class DefaultGridPainter : IGridPainter
    {
        private int[] m_MarkedRows = new int[0];

        public bool ShouldCellBeBold(GridColumn column, int row)
        {
            return Array.IndexOf(m_MarkedRows, row) >= 0;
        }

        public bool ShouldCellBeColored(GridColumn column, int row)
        {
            return false;
        }

        public Color CellColor { get; set; }

        public int[] MarkedRows
        {
            set { m_MarkedRows = value; }
        }
    }
}
