// Stand-in for WPF's PresentationCore under Mono (run time only): the colour, font, brush and
// duration values that 011's style singletons hold and 009's presentation adapters hand them,
// so loading a workspace's styles runs where WPF is absent. Windows loads the real assembly.
namespace System.Windows.Media
{
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(byte a, byte r, byte g, byte b)
        {
            return new Color { A = a, R = r, G = g, B = b };
        }
    }

    public static class Colors
    {
        private static Color Of(System.Drawing.Color color)
        {
            return Color.FromArgb(color.A, color.R, color.G, color.B);
        }

        public static Color Black { get { return Of(System.Drawing.Color.Black); } }
        public static Color White { get { return Of(System.Drawing.Color.White); } }
        public static Color Gray { get { return Of(System.Drawing.Color.Gray); } }
        public static Color DarkOrange { get { return Of(System.Drawing.Color.DarkOrange); } }
        public static Color Orange { get { return Of(System.Drawing.Color.Orange); } }
        public static Color DarkRed { get { return Of(System.Drawing.Color.DarkRed); } }
        public static Color Transparent { get { return Of(System.Drawing.Color.Transparent); } }
    }

    public class FontFamily
    {
        public FontFamily(string familyName)
        {
            Source = familyName;
        }

        public string Source { get; private set; }
    }

    public abstract class Brush
    {
    }

    public sealed class SolidColorBrush : Brush
    {
        public SolidColorBrush(Color color)
        {
            Color = color;
        }

        public Color Color { get; set; }
    }

    public static class Brushes
    {
        public static SolidColorBrush Black { get { return new SolidColorBrush(Colors.Black); } }
        public static SolidColorBrush White { get { return new SolidColorBrush(Colors.White); } }
    }
}

namespace System.Windows
{
    public struct FontStyle
    {
        internal int Value;
    }

    public static class FontStyles
    {
        public static FontStyle Normal { get { return new FontStyle { Value = 0 }; } }
        public static FontStyle Oblique { get { return new FontStyle { Value = 1 }; } }
        public static FontStyle Italic { get { return new FontStyle { Value = 2 }; } }
    }

    public struct FontWeight
    {
        internal int Weight;
    }

    public static class FontWeights
    {
        public static FontWeight Normal { get { return new FontWeight { Weight = 400 }; } }
        public static FontWeight Regular { get { return new FontWeight { Weight = 400 }; } }
        public static FontWeight Bold { get { return new FontWeight { Weight = 700 }; } }
    }

    public struct Duration
    {
        public Duration(TimeSpan timeSpan)
        {
            TimeSpan = timeSpan;
        }

        public TimeSpan TimeSpan { get; private set; }
    }
}
