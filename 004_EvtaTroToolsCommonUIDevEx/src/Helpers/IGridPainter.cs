using System.Drawing;
using DevExpress.XtraGrid.Columns;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Interfejs IGridPainter
    /// </summary>
    public interface IGridPainter
    {
        /// <summary>
        /// Sprawdza czy dana komórka powinna być pogrubiona
        /// </summary>
        /// <param name="column">Kolumna komórki</param>
        /// <param name="row">Wiersz komórki</param>
        bool ShouldCellBeBold(GridColumn column, int row);

        /// <summary>
        /// Sprawdza czy dana komórka powinna być pokolorowana
        /// </summary>
        /// <param name="column">Kolumna komórki</param>
        /// <param name="row">Wiersz komórki</param>
        bool ShouldCellBeColored(GridColumn column, int row);

        /// <summary>
        /// Właściwość CellColor
        /// </summary>
        Color CellColor { get; set; }

        /// <summary>
        /// Właściwość MarkedRows
        /// </summary>
        int[] MarkedRows { set; }
    }
}
