/*
 * Stores a colour as separate ARGB numbers plus a name and a named-colour flag, so that it can
 * round-trip through XML, and turns it back into a Color. A named colour is rebuilt from its name
 * alone, so its stored ARGB numbers are ignored on conversion.
 */
using System;
using System.Drawing;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    public class XmlColor : IXmlColor
    {
        public int A { get; set; }
        public int R { get; set; }
        public int G { get; set; }
        public int B { get; set; }
        
        public String name { get; set; }
        public Boolean isNamedColor { get; set; }

        public XmlColor()
            : this(Color.Empty) { }

        /// <summary>
        /// This constructor leaves name null and isNamedColor false, so the colour converts back
        /// from its ARGB numbers.
        /// </summary>
        public XmlColor(int a, int r, int g, int b)
        {
            this.A = a;
            this.R = r;
            this.G = g;
            this.B = b;
        }

        public XmlColor(Color color)
        {
            A = color.A;
            R = color.R;
            G = color.G;
            B = color.B;
            isNamedColor = color.IsNamedColor;
            name = color.Name;
        }
        
        public Color ToCLRColor()
        {
            if (isNamedColor)
            {
                return Color.FromName(this.name);
            }

            return Color.FromArgb(A, R, G, B);
        }

        Color IXmlColor.ToColor()
        {
            return ToCLRColor();
        }
    }
}
