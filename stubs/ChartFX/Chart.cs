// Stand-in for the ChartFX.WinForms charting library, which no package registry serves: only the types and
// members that ProTrader's files use, written from those callers. It draws with the ZedGraph package, because
// Mono's System.Windows.Forms.DataVisualization throws NotImplementedException when a chart area or series is
// added and paints nothing.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ChartFX.WinForms.Adornments;
using Z = ZedGraph;

namespace ChartFX.WinForms
{
    [Flags] public enum ChartStyles { None = 0, AutoScrollOptimized = 1 }
    [Flags] public enum AxisStyles { None = 0, ExtraLabel = 1 }
    public enum FieldUsage { NotUsed, Value, XValue }

    public class FieldMap
    {
        internal readonly string Name; internal readonly FieldUsage Usage;
        public FieldMap(string name, FieldUsage usage) { Name = name; Usage = usage; }
    }

    public class FieldMapCollection : List<FieldMap> { }
    public class DataSourceSettings { public FieldMapCollection Fields { get; } = new FieldMapCollection(); }
    public class ExtensionCollection : List<object> { }
    public class Grid { public Color Color { get; set; } = Color.LightGray; }
    public class AxisGrids { public Grid Major { get; } = new Grid(); public Grid Minor { get; } = new Grid(); }
    public class SeriesAttributes { public Color Color { get; set; } }
    public class SeriesAttributesCollection : List<SeriesAttributes> { }

    public class LegendBox
    {
        public Font Font { get; set; }
        public Color TextColor { get; set; } = Color.Black;
        public bool Visible { get; set; } = true;
    }

    /// <summary>An axis; Min, Max and PixelsPerUnit are those of the last layout.</summary>
    public class Axis
    {
        internal Chart Chart; double min, max, ppu;
        public double Min { get { Chart?.Lay(); return min; } }
        public double Max { get { Chart?.Lay(); return max; } }
        public double PixelsPerUnit { get { Chart?.Lay(); return ppu; } }
        public AxisStyles Style { get; set; }
        public Font Font { get; set; }
        public Color TextColor { get; set; } = Color.Black;
        public AxisGrids Grids { get; } = new AxisGrids();

        internal void Apply(Z.Axis a, Font fallback)
        {
            var f = a.Scale.FontSpec; var font = Font ?? fallback;
            f.Family = font.Name; f.Size = font.SizeInPoints; f.IsBold = font.Bold; f.IsItalic = font.Italic; f.FontColor = TextColor;
            a.Title.IsVisible = false;
            a.MajorGrid.IsVisible = true; a.MajorGrid.Color = Grids.Major.Color; a.MinorGrid.Color = Grids.Minor.Color;
        }

        internal void Take(Z.Axis a, float pixels) { min = a.Scale.Min; max = a.Scale.Max; ppu = max > min ? pixels / (max - min) : 1; }
    }

    public class Pane
    {
        internal Chart Chart; internal Rectangle Rect;
        public Rectangle BoundingRectangle { get { Chart.Lay(); return Rect; } }
    }

    public class ChartData
    {
        internal Chart Chart;
        public int Points => Chart.Rows().Count;
    }

    /// <summary>
    /// A chart bound to a DataTable: the XValue field gives the bar times (the X axis counts bars), the Value
    /// fields the price series. An attached Financial object draws them; otherwise each value series is a line.
    /// </summary>
    public class Chart : Control
    {
        object source; BackgroundBase background; BorderBase border; Color plotAreaColor = Color.White;
        bool laid; internal Financial.Financial Financial; Z.MasterPane master;

        public Chart()
        {
            DoubleBuffered = true;
            SetStyle(ControlStyles.ResizeRedraw, true);
            AxisX = new Axis { Chart = this }; AxisY = new Axis { Chart = this };
            MainPane = new Pane { Chart = this }; Data = new ChartData { Chart = this };
        }

        public Axis AxisX { get; }
        public Axis AxisY { get; }
        public ChartData Data { get; }
        public Pane MainPane { get; }
        public DataSourceSettings DataSourceSettings { get; } = new DataSourceSettings();
        public ChartStyles ExtraStyle { get; set; }
        public ExtensionCollection Extensions { get; } = new ExtensionCollection();
        public LegendBox LegendBox { get; } = new LegendBox();
        public BackgroundBase Background { get => background; set { background = value; Changed(); } }
        public BorderBase Border { get => border; set { border = value; Changed(); } }
        public Color PlotAreaColor { get => plotAreaColor; set { plotAreaColor = value; Changed(); } }

        public object DataSource
        {
            get => source;
            set
            {
                if (source is DataTable old) { old.RowChanged -= OnRows; old.RowDeleted -= OnRows; old.TableCleared -= OnCleared; }
                source = value;
                if (value is DataTable t) { t.RowChanged += OnRows; t.RowDeleted += OnRows; t.TableCleared += OnCleared; }
                Changed();
            }
        }

        void OnRows(object sender, DataRowChangeEventArgs e) => Changed();
        void OnCleared(object sender, DataTableClearEventArgs e) => Changed();

        /// <summary>Marks the layout stale and repaints, from any thread.</summary>
        internal void Changed()
        {
            laid = false;
            if (!IsHandleCreated) return;
            if (InvokeRequired) BeginInvoke(new Action(Invalidate)); else Invalidate();
        }

        internal List<DataRow> Rows() => source is DataTable t
            ? t.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted && r.RowState != DataRowState.Detached).ToList()
            : new List<DataRow>();

        protected override void OnResize(EventArgs e) { laid = false; base.OnResize(e); }

        internal void Lay()
        {
            if (laid) return;
            using (var g = CreateGraphics()) Build(g);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (!laid) Build(e.Graphics);
            master.Draw(e.Graphics);
            base.OnPaint(e);
        }

        void Build(Graphics g)
        {
            var rows = Rows();
            var x = DataSourceSettings.Fields.FirstOrDefault(m => m.Usage == FieldUsage.XValue);
            var dates = rows.Select(r => x != null && r[x.Name] is DateTime d ? d : DateTime.MinValue).ToArray();
            var values = DataSourceSettings.Fields.Where(m => m.Usage == FieldUsage.Value)
                .Select(m => rows.Select(r => r[m.Name] is DBNull ? double.NaN : Convert.ToDouble(r[m.Name])).ToArray()).ToList();
            string format = dates.Any(d => d.TimeOfDay != TimeSpan.Zero) ? "HH:mm" : "dd/MM/yy";

            master = new Z.MasterPane("", ClientRectangle) { InnerPaneGap = 2 };
            master.Title.IsVisible = false; master.Margin.All = 4;
            master.Fill = (background as GradientBackground)?.ToFill() ?? new Z.Fill(BackColor);
            master.Border = border is SimpleBorder b ? b.ToBorder() : new Z.Border(false, Color.Black, 1);
            var panes = new List<Z.GraphPane>();
            Func<Axis, Z.GraphPane> newPane = y =>
            {
                var p = new Z.GraphPane { IsFontsScaled = false };
                p.Title.IsVisible = false; p.Fill.IsVisible = false; p.Border.IsVisible = false;
                p.Chart.Fill = new Z.Fill(plotAreaColor);
                p.Legend.IsVisible = LegendBox.Visible;
                var lf = LegendBox.Font ?? Font;
                p.Legend.FontSpec.Family = lf.Name; p.Legend.FontSpec.Size = lf.SizeInPoints; p.Legend.FontSpec.FontColor = LegendBox.TextColor;
                AxisX.Apply(p.XAxis, Font); y.Apply(p.YAxis, Font);
                var s = p.XAxis.Scale;
                s.Min = -0.5; s.Max = Math.Max(rows.Count, 1) - 0.5;
                s.MajorStep = s.MinorStep = Math.Max(1, Math.Ceiling(rows.Count / 8.0));
                p.XAxis.ScaleFormatEvent += (gp, a, v, i) =>
                {
                    int n = (int)Math.Round(v);
                    return n >= 0 && n < dates.Length && Math.Abs(v - n) < 1e-6 ? dates[n].ToString(format) : "";
                };
                panes.Add(p); master.Add(p);
                return p;
            };
            var main = newPane(AxisY);
            if (Financial != null) Financial.Plot(main, values, newPane);
            else for (int i = 0; i < values.Count; i++)
                main.AddCurve("", Enumerable.Range(0, rows.Count).Select(n => (double)n).ToArray(), values[i], Color.Black, Z.SymbolType.None);
            for (int i = 0; i < panes.Count - 1; i++) panes[i].XAxis.Scale.IsVisible = false;

            master.SetLayout(g, true, panes.Select(p => 1).ToArray(), panes.Select((p, i) => i == 0 ? 3f : 1f).ToArray());
            master.AxisChange(g);
            AxisX.Take(main.XAxis, main.Chart.Rect.Width); AxisY.Take(main.YAxis, main.Chart.Rect.Height);
            MainPane.Rect = Rectangle.Round(main.Chart.Rect);
            laid = true;
        }
    }
}

namespace ChartFX.WinForms.Adornments
{
    public class BackgroundBase { }
    public class BorderBase { }
    public enum GradientType { VerticalCentered }
    public enum SimpleBorderType { None }

    /// <summary>A top-to-bottom gradient: Colors run from the top colour to the last one at the Position stops.</summary>
    public class GradientBackground : BackgroundBase
    {
        public GradientBackground(GradientType type) { }
        public Color[] Colors { get; } = { Color.White, Color.LightGray };
        public float[] Position { get; } = { 0f, 0.5f, 1f };

        internal ZedGraph.Fill ToFill() =>
            new ZedGraph.Fill(Position.Select((p, i) => Colors[Math.Min(i, Colors.Length - 1)]).ToArray(), Position, 90f);
    }

    public class SimpleBorder : BorderBase
    {
        readonly SimpleBorderType type; readonly Color color;
        public SimpleBorder(SimpleBorderType type, Color color) { this.type = type; this.color = color; }
        internal ZedGraph.Border ToBorder() => new ZedGraph.Border(type != SimpleBorderType.None, color, 1);
    }
}

namespace ChartFX.WinForms.Annotation
{
    /// <summary>The annotation extension; it holds no annotations, as no caller adds any.</summary>
    public class Annotations { }
}
