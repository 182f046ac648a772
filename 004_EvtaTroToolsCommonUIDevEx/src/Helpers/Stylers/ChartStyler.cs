/*
 * Styles a ChartControl whose diagram is an XYDiagram. Axis titles and labels get the chart
 * style's title and axis fonts and colors, and ChartHelper sets up the plot area gradient. The
 * control takes the top gradient color as its back color, and both axes share one grid line color.
 * Charts with any other kind of diagram are left untouched.
 */
using System.Drawing;
using DevExpress.XtraCharts;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="ChartControl"/>.
    /// </summary>
    internal class ChartStyler : Styler<ChartControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(ChartControl chartControl)
        {
            var xyDiagram = chartControl.Diagram as XYDiagram;
            if (xyDiagram == null)
            {
                // Every later step reads the X and Y axes, so a chart with no diagram or a non-XY
                // diagram is skipped.
                return;
            }

            SetupChartTitle(xyDiagram);
            SetupChartLabels(xyDiagram);

            var chartStyle = CommonStyle.styles.chart;
            var plotAreaColor = chartStyle.plotAreaColor;
            var backgroundColor = chartStyle.plotAreaColor;
            // Both gradient colors are read from the chart style and converted to System.Drawing
            // colors before ChartHelper is called.
            ChartHelper.SetupChartAreaGradient(chartControl, plotAreaColor.ToCLRColor(), backgroundColor.ToCLRColor());

            chartControl.BackColor = chartStyle.backgroundTopGradientColor.ToCLRColor();

            var gridLineColor = chartStyle.gridLineColor.ToCLRColor();
            // Major and minor grid lines on both axes all get the same color.
            xyDiagram.AxisX.GridLines.Color = gridLineColor;
            xyDiagram.AxisX.GridLines.MinorColor = gridLineColor;
            xyDiagram.AxisY.GridLines.Color = gridLineColor;
            xyDiagram.AxisY.GridLines.MinorColor = gridLineColor;
        }

        private void SetupChartLabels(XYDiagram xyDiagram)
        {
            var labelFont = CommonStyle.styles.chart.axisFont;
            var fontStyle = labelFont.ToCLRFont();
            // Each axis gets its own Font, built from the converted font and its style, rather
            // than sharing one Font object.
            xyDiagram.AxisX.Label.Font = new Font(fontStyle, fontStyle.Style);
            xyDiagram.AxisY.Label.Font = new Font(fontStyle, fontStyle.Style);

            var labelColor = labelFont.foreColor.ToCLRColor();
            xyDiagram.AxisX.Label.TextColor = labelColor;
            xyDiagram.AxisY.Label.TextColor = labelColor;
        }

        private void SetupChartTitle(XYDiagram xyDiagram)
        {
            XmlFont titleFont = CommonStyle.styles.chart.titleFont;
            var fontStyle = titleFont.ToCLRFont();
            xyDiagram.AxisX.Title.Font = new Font(fontStyle, fontStyle.Style);
            xyDiagram.AxisY.Title.Font = new Font(fontStyle, fontStyle.Style);

            var titleColor = titleFont.foreColor.ToCLRColor();
            xyDiagram.AxisX.Title.TextColor = titleColor;
            xyDiagram.AxisY.Title.TextColor = titleColor;
        }
    }
}
