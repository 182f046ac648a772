/*
 * Holds two chart colours and a maximum font size, stored under the tools.common root. Initialize
 * only replaces missing colours with empty ones. Reset also sets the size to 8.25.
 */
namespace EvtaTro.Tools.Common.Services.Style.Data
{
    using System.Xml.Serialization;

    [XmlRoot("tools.common")]
    public class ToolsCommonStyle : IStyle
    {
        public XmlColor chartColor1 { get; set; }
        public XmlColor chartColor2 { get; set; }
        /// <summary>
        /// Because this is a plain float, Initialize cannot tell when it is missing. A value that
        /// is never set stays 0 until Reset.
        /// </summary>
        public float maxFontSizeInPoints { get; set; }

        public string XmlElement
        {
            get { return "tools.common"; }
        }

        public void Initialize()
        {
            if (chartColor1 == null)
            {
                chartColor1 = new XmlColor();
            }

            if (chartColor2 == null)
            {
                chartColor2 = new XmlColor();
            }
        }

        public void Reset()
        {
            Initialize();

            this.maxFontSizeInPoints = 8.25f;
            this.chartColor1 = new XmlColor();
            this.chartColor2 = new XmlColor();
        }
    }
}
