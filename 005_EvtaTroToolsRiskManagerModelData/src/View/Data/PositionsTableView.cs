using System.Collections.Generic;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    /// <summary>
    /// What a positions grid shows: its rows and the totals below them (null where not shown).
    /// </summary>
    public class PositionsTableView
    {
        public PositionsTableView(IEnumerable<PositionsTableRow> rows, PositionsTableRow actualTotal, PositionsTableRow simulatedTotal, PositionsTableRow combinedTotal)
        {
            TableData = new PositionsTableData(rows);
            ActualTotal = actualTotal;
            SimulatedTotal = simulatedTotal;
            CombinedTotal = combinedTotal;
        }

        public PositionsTableData TableData { get; }

        public PositionsTableRow ActualTotal { get; }

        public PositionsTableRow SimulatedTotal { get; }

        public PositionsTableRow CombinedTotal { get; }
    }

    public class PositionsTableData
    {
        public PositionsTableData(IEnumerable<PositionsTableRow> rows)
        {
            Rows = new List<PositionsTableRow>(rows);
        }

        public List<PositionsTableRow> Rows { get; }

        public List<PositionsTableColumns> SortedColumns { get; } = new List<PositionsTableColumns>();
    }
}
