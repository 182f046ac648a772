/*
 * Stores a font's family, size, style, unit and optional fore colour as settable properties for
 * XML, and builds a Font from them. The shorter constructors chain down to the five-argument one.
 * Where an argument is left out, they pass Regular style, GraphicsUnit.World or Color.Empty.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    public class XmlFont : IXmlFont
    {
        public String fontFamily { get; set; }
        public GraphicsUnit graphicsUnit { get; set; }
        public float size { get; set; }
        public FontStyle style { get; set; }
        public XmlColor foreColor { get; set; }

        /// <summary>
        /// Leaves every property at its default, with foreColor null, for an XML serializer to fill
        /// in.
        /// </summary>
        public XmlFont() { }

        public XmlFont(string fontFamily, Single size)
            : this(fontFamily, size, Color.Empty) { }

        public XmlFont(string fontFamily, Single size, Color foreColor)
            : this(fontFamily, size, FontStyle.Regular, foreColor) { }

        public XmlFont(string fontFamily, Single size, FontStyle style, Color foreColor)
            : this(fontFamily, size, style, GraphicsUnit.World, foreColor) { }

        public XmlFont(string fontFamily, Single size, FontStyle style, GraphicsUnit graphicsUnit)
            : this(fontFamily, size, style, graphicsUnit, Color.Empty) { }

        public XmlFont(string fontFamily, Single size, FontStyle style, GraphicsUnit graphicsUnit, Color foreColor)
        {
            this.fontFamily = fontFamily;
            this.size = size;
            this.style = style;
            this.graphicsUnit = graphicsUnit;

            // Color.Empty means no fore colour. foreColor then stays null, which is why the style
            // classes fill it in afterwards.
            if (foreColor != Color.Empty)
            {
                this.foreColor = new XmlColor(foreColor);
            }
        }

        public Font ToCLRFont()
        {
            // The fore colour is not part of the Font that is returned. Callers read it separately
            // through foreColor.
            return new Font(fontFamily, size, style, graphicsUnit);
        }

        Font IXmlFont.ToFont()
        {
            return ToCLRFont();
        }

        IXmlColor IXmlFont.foreColor
        {
            get { return foreColor; }
        }
    }
}
