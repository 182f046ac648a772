// Part of the ChartFX stand-in (see Chart.cs): the studies' values and the drawings' lines, computed from the bars.
// Periods are the usual textbook ones; a value that a window does not cover yet is NaN and is not drawn.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Z = ZedGraph;

namespace ChartFX.WinForms.Financial
{
    static class Indicators
    {
        const double NaN = double.NaN;

        static double[] Map(int n, Func<int, double> f) { var r = new double[n]; for (int i = 0; i < n; i++) r[i] = f(i); return r; }
        static double[] Zip(double[] a, double[] b, Func<double, double, double> f) => Map(a.Length, i => f(a[i], b[i]));
        static double[] Win(double[] x, int p, Func<IEnumerable<double>, double> f) => Map(x.Length, i => i < p - 1 ? NaN : f(x.Skip(i - p + 1).Take(p)));
        static double[] Lag(double[] x, int p) => Map(x.Length, i => i < p ? NaN : x[i - p]);
        static double[] Sma(double[] x, int p) => Win(x, p, w => w.Average());
        static double[] Std(double[] x, int p) => Win(x, p, w => { var m = w.Average(); return Math.Sqrt(w.Average(y => (y - m) * (y - m))); });
        static double[] Wma(double[] x, int p) => Win(x, p, w => w.Select((y, k) => y * (k + 1)).Sum() / (p * (p + 1) / 2.0));
        static double[] Change(double[] x, int p) => Zip(x, Lag(x, p), (a, b) => (a - b) / b);
        static double[] Times(double[] x, double f) => Map(x.Length, i => x[i] * f);

        static double[] Ema(double[] x, int p)
        {
            double k = 2.0 / (p + 1), e = NaN;
            return Map(x.Length, i => double.IsNaN(x[i]) ? NaN : (e = double.IsNaN(e) ? x[i] : e + k * (x[i] - e)));
        }

        /// <summary>How many lines a study draws.</summary>
        internal static int Lines(AnalyticalStudy t) =>
            t == AnalyticalStudy.BollingerBands ? 3 : t == AnalyticalStudy.Envelopes || t == AnalyticalStudy.Stochastics || t == AnalyticalStudy.MACD ? 2 : 1;

        /// <summary>The study's lines. Volume studies draw nothing when the data has no volume series.</summary>
        internal static double[][] Compute(AnalyticalStudy t, double[] h, double[] l, double[] c, double[] v)
        {
            int n = c.Length;
            double[] range = Zip(h, l, (a, b) => a - b), hh = Win(h, 14, w => w.Max()), ll = Win(l, 14, w => w.Min());
            double[] typical = Map(n, i => (h[i] + l[i] + c[i]) / 3), prev = Lag(c, 1), sma20 = Sma(c, 20);
            Func<double[], double[][]> one = x => new[] { x };
            switch (t)
            {
                case AnalyticalStudy.SimpleMovingAverage: return one(sma20);
                case AnalyticalStudy.ExponentialMovingAverage: return one(Ema(c, 20));
                case AnalyticalStudy.TriangularMovingAverage: return one(Sma(Sma(c, 10), 11));
                case AnalyticalStudy.WeightedMovingAverage: return one(Wma(c, 20));
                case AnalyticalStudy.BollingerBands:
                    var sd = Std(c, 20);
                    return new[] { sma20, Zip(sma20, sd, (m, s) => m + 2 * s), Zip(sma20, sd, (m, s) => m - 2 * s) };
                case AnalyticalStudy.Envelopes: return new[] { Times(sma20, 1.025), Times(sma20, 0.975) };
                case AnalyticalStudy.MedianPrice: return one(Map(n, i => (h[i] + l[i]) / 2));
                case AnalyticalStudy.TypicalPrice: return one(typical);
                case AnalyticalStudy.WeightedClose: return one(Map(n, i => (h[i] + l[i] + 2 * c[i]) / 4));
                case AnalyticalStudy.MassIndex:
                    var e9 = Ema(range, 9);
                    return one(Win(Zip(e9, Ema(e9, 9), (a, b) => a / b), 25, w => w.Sum()));
                case AnalyticalStudy.VolatilityChaikins: return one(Times(Change(Ema(range, 10), 10), 100));
                case AnalyticalStudy.WilliamsR: return one(Map(n, i => (hh[i] - c[i]) / (hh[i] - ll[i]) * -100));
                case AnalyticalStudy.AverageTrueRange:
                    return one(Sma(Map(n, i => i == 0 ? range[0] : Math.Max(range[i], Math.Max(Math.Abs(h[i] - prev[i]), Math.Abs(l[i] - prev[i])))), 14));
                case AnalyticalStudy.CommodityChannelIndex:
                    var tp20 = Sma(typical, 20);
                    var dev = Map(n, i => i < 19 ? NaN : typical.Skip(i - 19).Take(20).Average(y => Math.Abs(y - tp20[i])));
                    return one(Map(n, i => (typical[i] - tp20[i]) / (0.015 * dev[i])));
                case AnalyticalStudy.Stochastics:
                    var k = Map(n, i => (c[i] - ll[i]) / (hh[i] - ll[i]) * 100);
                    return new[] { k, Sma(k, 3) };
                case AnalyticalStudy.StandardDeviation: return one(Std(c, 20));
                case AnalyticalStudy.RateOfChange: return one(Change(c, 10));
                case AnalyticalStudy.PercentualRateOfChange: return one(Times(Change(c, 10), 100));
                case AnalyticalStudy.Performance: return one(Map(n, i => (c[i] / c[0] - 1) * 100));
                case AnalyticalStudy.Momentum: return one(Zip(c, Lag(c, 10), (a, b) => a - b));
                case AnalyticalStudy.DetrendedPriceOscillator: return one(Zip(Lag(c, 11), sma20, (a, b) => a - b));
                case AnalyticalStudy.RelativeStrengthIndex:
                    var up = Sma(Zip(c, prev, (a, b) => Math.Max(a - b, 0)), 14);
                    var down = Sma(Zip(c, prev, (a, b) => Math.Max(b - a, 0)), 14);
                    return one(Zip(up, down, (u, d) => d == 0 ? 100 : 100 - 100 / (1 + u / d)));
                case AnalyticalStudy.VerticalHorizontalFilter:
                    var moves = Win(Zip(c, prev, (a, b) => Math.Abs(a - b)), 28, w => w.Sum());
                    return one(Map(n, i => (c.Skip(i - 27).Take(28).Max() - c.Skip(i - 27).Take(28).Min()) / moves[i]));
                case AnalyticalStudy.TRIX: return one(Times(Change(Ema(Ema(Ema(c, 15), 15), 15), 1), 100));
                case AnalyticalStudy.MACD:
                    var macd = Zip(Ema(c, 12), Ema(c, 26), (a, b) => a - b);
                    return new[] { macd, Ema(macd, 9) };
            }
            if (v == null) return new double[0][];
            switch (t)
            {
                case AnalyticalStudy.Volume: return one(v);
                case AnalyticalStudy.OnBalanceVolume:
                    double obv = 0; return one(Map(n, i => obv += i == 0 ? 0 : Math.Sign(c[i] - c[i - 1]) * v[i]));
                case AnalyticalStudy.PriceAndVolumeTrend:
                    double pvt = 0; return one(Map(n, i => pvt += i == 0 ? 0 : (c[i] - c[i - 1]) / c[i - 1] * v[i]));
                case AnalyticalStudy.VolumeOscillator: return one(Zip(Sma(v, 5), Sma(v, 10), (a, b) => a - b));
                case AnalyticalStudy.NegativeVolumeIndex:
                    double nvi = 1000; return one(Map(n, i => nvi *= i > 0 && v[i] < v[i - 1] ? c[i] / c[i - 1] : 1));
                case AnalyticalStudy.PositiveVolumeIndex:
                    double pvi = 1000; return one(Map(n, i => pvi *= i > 0 && v[i] > v[i - 1] ? c[i] / c[i - 1] : 1));
                case AnalyticalStudy.EaseOfMovement:
                    return one(Sma(Map(n, i => i == 0 ? NaN : ((h[i] + l[i]) / 2 - (h[i - 1] + l[i - 1]) / 2) / (v[i] / range[i])), 14));
            }
            var flow = Map(n, i => range[i] == 0 ? 0 : ((c[i] - l[i]) - (h[i] - c[i])) / range[i] * v[i]);
            double ad = 0; var acc = Map(n, i => ad += flow[i]);
            switch (t)
            {
                case AnalyticalStudy.AccumulationDistribution: return one(acc);
                case AnalyticalStudy.ChaikinOscillator: return one(Zip(Ema(acc, 3), Ema(acc, 10), (a, b) => a - b));
                default: // MoneyFlowIndex
                    var money = Map(n, i => typical[i] * v[i]);
                    var plus = Win(Map(n, i => i > 0 && typical[i] > typical[i - 1] ? money[i] : 0), 14, w => w.Sum());
                    var minus = Win(Map(n, i => i > 0 && typical[i] < typical[i - 1] ? money[i] : 0), 14, w => w.Sum());
                    return one(Zip(plus, minus, (p, m) => m == 0 ? 100 : 100 - 100 / (1 + p / m)));
            }
        }
    }

    static class Drawings
    {
        static readonly double[] fib = { 0.382, 0.5, 0.618 };

        /// <summary>
        /// Places a drawing from the lowest low to the highest high, in the order the two occur, as it stands
        /// before the user moves it: lines in bar (X) and price (Y) units.
        /// </summary>
        internal static IEnumerable<Z.GraphObj> Place(AnalyticalDrawing t, double[] h, double[] l, double[] c, Color color)
        {
            int n = c.Length; if (n == 0) yield break;
            int lo = Array.IndexOf(l, l.Min()), hi = Array.IndexOf(h, h.Max()), last = n - 1;
            double x1 = Math.Min(lo, hi), x2 = Math.Max(lo, hi), y1 = lo < hi ? l[lo] : h[hi], y2 = lo < hi ? h[hi] : l[lo];
            double dx = Math.Max(x2 - x1, 1), dy = y2 - y1, top = h[hi], bottom = l[lo];
            Func<double, double, double, double, Z.GraphObj> line = (a, b, e, f) => new Z.LineObj(color, a, b, e, f) { IsClippedToChartRect = true };
            Func<double, Z.GraphObj> ray = slope => line(x1, y1, last, y1 + slope * (last - x1));
            Func<double, Z.GraphObj> level = y => line(x1, y, last, y);
            switch (t)
            {
                case AnalyticalDrawing.TrendLine: yield return line(x1, y1, x2, y2); break;
                case AnalyticalDrawing.GannFan:
                    foreach (var r in new[] { 1 / 8.0, 1 / 4.0, 1 / 3.0, 1 / 2.0, 1, 2, 3, 4, 8 }) yield return ray(dy / dx * r);
                    break;
                case AnalyticalDrawing.FibonacciFan: foreach (var r in fib) yield return ray(dy / dx * (1 - r)); break;
                case AnalyticalDrawing.SpeedResistanceLines: foreach (var r in new[] { 1 / 3.0, 2 / 3.0, 1 }) yield return ray(dy / dx * r); break;
                case AnalyticalDrawing.FibonacciRetracement:
                    foreach (var r in new[] { 0, 0.236, 0.382, 0.5, 0.618, 1 }) yield return level(y2 - dy * r);
                    break;
                case AnalyticalDrawing.FibonacciArcs:
                    foreach (var r in fib)
                        yield return new Z.EllipseObj(x2 - dx * r, y2 + Math.Abs(dy) * r, 2 * dx * r, 2 * Math.Abs(dy) * r, color, Color.Empty)
                        { IsClippedToChartRect = true };
                    break;
                case AnalyticalDrawing.FibonacciTimeZones:
                    for (int a = 1, b = 1; x1 + b <= last; b += a, a = b - a) yield return line(x1 + b, bottom, x1 + b, top);
                    break;
                case AnalyticalDrawing.QuadrantLines:
                    for (int q = 0; q <= 4; q++) yield return level(bottom + (top - bottom) * q / 4);
                    break;
                case AnalyticalDrawing.MidpointTironeLevels:
                    foreach (var y in new[] { top - (top - bottom) / 3, (top + bottom) / 2, bottom + (top - bottom) / 3 }) yield return level(y);
                    break;
                case AnalyticalDrawing.MeanTironeLevels:
                    double mean = (top + bottom + c[last]) / 3;
                    foreach (var y in new[] { mean + top - bottom, 2 * mean - bottom, mean, 2 * mean - top, mean - (top - bottom) })
                        yield return level(y);
                    break;
            }
        }
    }
}
