using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    /// <summary>
    /// Styles for the all the items in the chart.
    /// </summary>
    public class ChartStyle : IStyle
    {
        /// <summary>
        /// Title text font; its foreColor is filled separately in Initialize because a font read
        /// from XML may lack one.
        /// </summary>
        public XmlFont titleFont { get; set; }

        /// <summary>
        /// Font used for all the axis labels and titles in the chart.
        /// </summary>
        public XmlFont axisFont { get; set; }

        /// <summary>
        /// The "Top" color of the gradient for the background of the chart.
        /// </summary>
        public XmlColor backgroundTopGradientColor { get; set; }

        /// <summary>
        /// The "bottom" color of the gradient the background of the chart.
        /// </summary>
        public XmlColor backgroundBottomGradientColor { get; set; }

        /// <summary>
        /// Color of the area where the curve is plotted.
        /// </summary>
        public XmlColor plotAreaColor { get; set; }

        /// <summary>
        /// Color of the grid lines in the chart.
        /// </summary>
        public XmlColor gridLineColor { get; set; }

        /// <summary>
        /// Color of zero X and zero Y axis lines
        /// </summary>
        public XmlColor zeroLineColor { get; set; }

        /// <summary>
        /// Color of multiple lines drawn at a specified position along one of the
        /// axis.  These lines make up the relative spread view of the examples.
        /// </summary>
        public XmlColor constantLineColor { get; set; }

        /// <summary>
        /// Color of the vertical strip describing +/- 1 sigma.
        /// </summary>
        public XmlColor oneSigmaStripColor { get; set; }

        /// <summary>
        /// Color of the vertical strip describing +/- 2 sigma.
        /// </summary>
        public XmlColor twoSigmaStripColor { get; set; }

        /// <summary>
        /// Color of the vertical strip describing +/- 3 sigma.
        /// </summary>
        public XmlColor threeSigmaStripColor { get; set; }

        /// <summary>
        /// XML Element name
        /// </summary>
        public string XmlElement { get { return "chart"; } }

        #region Interface IStyle methods

        /// <summary>
        /// Initialize to be called after xml document is loaded or built. It is this method's responsibility
        /// to make sure that no data elements are NULL.  If XML data is missing, this must have default
        /// values for any null element.  Null elements are created iff this method is used to set default
        /// values for them.
        /// </summary>
        public void Initialize()
        {
            titleFont = titleFont ?? new XmlFont("Arial", 10f);
            // Needed because a deserialised font can carry a null foreColor even when the font
            // itself is present.
            titleFont.foreColor = titleFont.foreColor ?? new XmlColor(Color.Black);

            axisFont = axisFont ?? new XmlFont("Arial", 10f);
            axisFont.foreColor = axisFont.foreColor ?? new XmlColor(Color.Black);

            backgroundTopGradientColor = backgroundTopGradientColor ?? new XmlColor(Color.White);

            backgroundBottomGradientColor = backgroundBottomGradientColor ?? new XmlColor(Color.White);

            plotAreaColor = plotAreaColor ?? new XmlColor(Color.White);

            // Arguments read as alpha first, so 255 is fully opaque; the same value is repeated in
            // Reset and both must stay in step.
            gridLineColor = gridLineColor ?? new XmlColor(255, 198, 208, 218);

            zeroLineColor = zeroLineColor ?? new XmlColor(Color.Black);

            constantLineColor = constantLineColor ?? new XmlColor(Color.Black);

            oneSigmaStripColor = oneSigmaStripColor ?? new XmlColor(Color.Beige);

            twoSigmaStripColor = twoSigmaStripColor ?? new XmlColor(Color.LightGray);

            threeSigmaStripColor = threeSigmaStripColor ?? new XmlColor(Color.Bisque);
        }

        /// <summary>
        /// Called when the data is missing or corrupt.  This will force the object into a
        /// sensible default state with defaults for each data element
        /// </summary>
        public void Reset()
        {
            // Reset overwrites every member afterwards, so this Initialize call only matters for
            // members Reset does not assign.
            Initialize();
            // Reset builds fonts with the colour in the constructor, unlike Initialize, which
            // patches foreColor separately; both defaults must match.
            titleFont = new XmlFont("Arial", 10f, Color.Black);
            axisFont = new XmlFont("Arial", 10f, Color.Black);
            backgroundTopGradientColor = new XmlColor(Color.White);
            backgroundBottomGradientColor = new XmlColor(Color.White);
            plotAreaColor = new XmlColor(Color.White);
            gridLineColor = new XmlColor(255, 198, 208, 218);
            zeroLineColor = new XmlColor(Color.Black);
            constantLineColor = new XmlColor(Color.Black);
            oneSigmaStripColor = new XmlColor(Color.Beige);
            twoSigmaStripColor = new XmlColor(Color.LightGray);
            threeSigmaStripColor = new XmlColor(Color.Bisque);
        }

        #endregion
    }
}
