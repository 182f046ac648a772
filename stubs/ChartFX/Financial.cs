// Stand-in for the ChartFX.WinForms financial extension (see Chart.cs): price displays, studies computed from the
// bars, and analytical drawings placed on the bars' extremes, drawn with ZedGraph.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Z = ZedGraph;

namespace ChartFX.WinForms.Financial
{
    public enum ShowPanesTitle { SinglePane }
    public enum PriceDisplay { Line, HighLowClose, OpenHighLowClose, Candlestick }

    // The member names are read by name (the style's "<member>LineColor" fields), so they stay as they are.
    public enum AnalyticalStudy
    {
        SimpleMovingAverage, ExponentialMovingAverage, TriangularMovingAverage, WeightedMovingAverage, BollingerBands,
        Envelopes, MedianPrice, TypicalPrice, WeightedClose, Volume, MassIndex, PriceAndVolumeTrend, VolumeOscillator,
        VolatilityChaikins, OnBalanceVolume, NegativeVolumeIndex, PositiveVolumeIndex, EaseOfMovement, WilliamsR,
        AverageTrueRange, CommodityChannelIndex, Stochastics, AccumulationDistribution, ChaikinOscillator, MoneyFlowIndex,
        StandardDeviation, RateOfChange, PercentualRateOfChange, Performance, Momentum, DetrendedPriceOscillator,
        RelativeStrengthIndex, VerticalHorizontalFilter, TRIX, MACD
    }

    public enum AnalyticalDrawing
    {
        GannFan, FibonacciArcs, FibonacciFan, FibonacciRetracement, FibonacciTimeZones, MidpointTironeLevels,
        MeanTironeLevels, SpeedResistanceLines, QuadrantLines, TrendLine
    }

    /// <summary>Which of the chart's Value fields hold open, high, low and close (and volume, as the fifth).</summary>
    public class DataBindingSettings
    {
        public int OpenSeries { get; set; } = 0;
        public int HighSeries { get; set; } = 1;
        public int LowSeries { get; set; } = 2;
        public int CloseSeries { get; set; } = 3;
        public bool Default4SeriesHaveVolume { get; set; } = true;
    }

    public class Financial
    {
        Chart chart;
        public Financial() { Gallery = new Gallery(this); }
        public Chart Chart { get => chart; set { chart = value; value.Financial = this; value.Changed(); } }
        public DataBindingSettings DataBindingSettings { get; } = new DataBindingSettings();
        public ShowPanesTitle ShowPanesTitle { get; set; }
        public Gallery Gallery { get; }
        internal void Changed() => chart?.Changed();

        internal void Plot(Z.GraphPane main, List<double[]> values, Func<Axis, Z.GraphPane> newPane)
        {
            var b = DataBindingSettings; var a = Gallery.Analytical;
            if (values.Count <= new[] { b.OpenSeries, b.HighSeries, b.LowSeries, b.CloseSeries }.Max()) return;
            double[] o = values[b.OpenSeries], h = values[b.HighSeries], l = values[b.LowSeries], c = values[b.CloseSeries];
            double[] v = b.Default4SeriesHaveVolume && values.Count > 4 ? values[4] : null;
            double[] x = Enumerable.Range(0, c.Length).Select(i => (double)i).ToArray();
            Func<Func<int, bool>, bool, Z.StockPointList> bars = (take, open) =>
            {
                var list = new Z.StockPointList();
                for (int i = 0; i < c.Length; i++) if (take(i)) list.Add(i, h[i], l[i], open ? o[i] : double.NaN, c[i], 0);
                return list;
            };
            switch (a.PriceDisplay)
            {
                case PriceDisplay.Line:
                    main.AddCurve("Close", x, c, a.ClosePriceSeries.Color, Z.SymbolType.None);
                    break;
                case PriceDisplay.HighLowClose:
                    main.AddOHLCBar("Price", bars(i => true, false), a.LowPriceSeries.Color);
                    break;
                case PriceDisplay.OpenHighLowClose:
                    main.AddOHLCBar("Up", bars(i => c[i] >= o[i], true), a.OpenPriceSeries.Color);
                    main.AddOHLCBar("Down", bars(i => c[i] < o[i], true), a.ClosePriceSeries.Color);
                    break;
                case PriceDisplay.Candlestick:
                    var k = main.AddJapaneseCandleStick("Price", bars(i => true, true));
                    k.Stick.Color = a.HighPriceSeries.Color;
                    k.Stick.RisingFill = new Z.Fill(a.OpenPriceSeries.Color); k.Stick.FallingFill = new Z.Fill(a.ClosePriceSeries.Color);
                    k.Stick.RisingBorder = new Z.Border(a.HighPriceSeries.Color, 1); k.Stick.FallingBorder = new Z.Border(a.LowPriceSeries.Color, 1);
                    break;
            }
            foreach (var study in a.Studies)
            {
                var pane = study.Overlay ? main : newPane(study.AxisY);
                var lines = Indicators.Compute(study.Type, h, l, c, v);
                for (int i = 0; i < lines.Length && i < study.Series.Count; i++)
                    pane.AddCurve(i == 0 ? study.Type.ToString() : "", x, lines[i], study.Series[i].Color, Z.SymbolType.None);
            }
            foreach (var d in a.Drawings.Items)
                foreach (var obj in Drawings.Place(d.Type, h, l, c, d.Line.Color))
                    main.GraphObjList.Add(obj);
        }
    }

    public class Gallery
    {
        internal Gallery(Financial owner) { Analytical = new Analytical(owner); }
        public Analytical Analytical { get; }
    }

    public class Analytical
    {
        readonly Financial owner; PriceDisplay display = PriceDisplay.Candlestick;
        internal Analytical(Financial owner) { this.owner = owner; Studies = new StudyCollection(owner); Drawings = new DrawingCollection(owner); }
        public PriceDisplay PriceDisplay { get => display; set { display = value; owner.Changed(); } }
        public StudyCollection Studies { get; }
        public DrawingCollection Drawings { get; }
        public SeriesAttributes OpenPriceSeries { get; } = new SeriesAttributes { Color = Color.Green };
        public SeriesAttributes HighPriceSeries { get; } = new SeriesAttributes { Color = Color.Black };
        public SeriesAttributes LowPriceSeries { get; } = new SeriesAttributes { Color = Color.Black };
        public SeriesAttributes ClosePriceSeries { get; } = new SeriesAttributes { Color = Color.Red };
    }

    /// <summary>A study: drawn over the prices (moving averages, bands, price averages) or in a pane of its own.</summary>
    public class Study
    {
        static readonly Color[] palette = { Color.Blue, Color.DarkOrange, Color.Purple };
        internal readonly AnalyticalStudy Type;
        internal Study(AnalyticalStudy type)
        {
            Type = type;
            for (int i = 0; i < Indicators.Lines(type); i++) Series.Add(new SeriesAttributes { Color = palette[i] });
        }
        // The enum lists the studies drawn over the prices first, up to WeightedClose.
        internal bool Overlay => Type <= AnalyticalStudy.WeightedClose;
        public Axis AxisY { get; } = new Axis();
        public SeriesAttributesCollection Series { get; } = new SeriesAttributesCollection();
    }

    public class StudyCollection : IEnumerable<Study>
    {
        readonly Financial owner; readonly List<Study> items = new List<Study>();
        internal StudyCollection(Financial owner) { this.owner = owner; }
        public Study FindStudy(AnalyticalStudy type) => items.FirstOrDefault(s => s.Type == type);
        public Study Add(AnalyticalStudy type) { var s = new Study(type); items.Add(s); owner.Changed(); return s; }
        public void Remove(Study study) { items.Remove(study); owner.Changed(); }
        public IEnumerator<Study> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class LineAttributes { public Color Color { get; set; } = Color.Black; }

    public class DrawingFeature
    {
        internal readonly AnalyticalDrawing Type;
        internal DrawingFeature(AnalyticalDrawing type) { Type = type; }
        public LineAttributes Line { get; } = new LineAttributes();
    }

    public class DrawingCollection
    {
        readonly Financial owner; internal readonly List<DrawingFeature> Items = new List<DrawingFeature>();
        internal DrawingCollection(Financial owner) { this.owner = owner; }
        public DrawingFeature Add(AnalyticalDrawing type) { var d = new DrawingFeature(type); Items.Add(d); owner.Changed(); return d; }
        public void Clear() { Items.Clear(); owner.Changed(); }
    }
}

namespace ChartFX.WinForms.Financial.Internal
{
    public class StudyInfo
    {
        internal StudyInfo(AnalyticalStudy type) { StudyType = type; }
        public AnalyticalStudy StudyType { get; }
    }

    public static class StudiesList
    {
        public static StudyInfo LoadStudyType(Study study) => new StudyInfo(study.Type);
    }
}
