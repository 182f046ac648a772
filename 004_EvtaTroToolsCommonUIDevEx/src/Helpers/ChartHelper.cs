using System.Drawing;
using DevExpress.XtraCharts;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public static class ChartHelper
    {
        /// <summary>
        /// The plot area of an XY chart is filled from topColor down to bottomColor; other charts
        /// are left alone.
        /// </summary>
        public static void SetupChartAreaGradient(ChartControl chartControl, Color topColor, Color bottomColor)
        {
            var xyDiagram = chartControl.Diagram as XYDiagram;
            if (xyDiagram == null)
                return;

            xyDiagram.DefaultPane.BackColor = topColor;
            xyDiagram.DefaultPane.BackColor2 = bottomColor;
        }
    }
}
