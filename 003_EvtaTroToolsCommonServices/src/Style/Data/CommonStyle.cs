using System.Drawing;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    /// <summary>
    /// Matches the workspace root element, so this type deserialises from the document root, paired
    /// with the empty XmlElement below.
    /// </summary>
    [XmlRoot("PTWorkspace")]
    public class CommonStyle : IStyle
    {
        public string XmlElement
        {
            get
            {
                // Empty tells StyleService not to navigate into a section and to read or replace
                // from the document root.
                return string.Empty;
            }
        }

        public Styles styles { get; set; }

        /// <summary>
        /// added this to be available from BridgeTrader.
        /// available for reusability
        /// </summary>
        public Font mainFont
        {
            // Throws if read before Initialize when styles or grid is null; the grid header font
            // is the application-wide main font.
            get { return styles.grid.fontHeader.ToCLRFont(); }
        }

        /// <summary>
        /// added this to be available from BridgeTrader.
        /// available for reusability
        /// </summary>
        public XmlColor mainColor
        {
            get
            {
                return styles.grid.fontHeader.foreColor;
            }
        }
        /// <summary>
        /// Initialize to be called after xml document is loaded or built. It is this method's responsibility
        /// to make sure that no data elements are NULL.  If XML data is missing, this must have default
        /// values for any null element.  Null elements are created iff this method is used to set default
        /// values for them.
        /// </summary>
        public void Initialize()
        {
            // Each child is created when missing and then initialised, so after this call no
            // section and none of its fields is null.
            if (styles == null)
            {
                styles = new Styles();
            }

            if (styles.window == null)
            {
                styles.window = new WindowStyle();
            }

            if (styles.grid == null)
            {
                styles.grid = new GridStyle();
            }

            if (styles.radItem == null)
            {
                styles.radItem = new RadItemStyle();
            }

            if (styles.chart == null)
            {
                styles.chart = new ChartStyle();
            }

            if (styles.mainForm == null)
            {
                styles.mainForm = new MainFormStyle();
            }

            if (styles.datePicker == null)
            {
                styles.datePicker = new DatePickerStyle();
            }

            styles.window.Initialize();
            styles.grid.Initialize();
            styles.radItem.Initialize();
            styles.chart.Initialize();
            styles.mainForm.Initialize();
            styles.datePicker.Initialize();
        }

        /// <summary>
        /// Called when the data is missing or corrupt.  This will force the object into a
        /// sensible default state with defaults for each data element
        /// </summary>
        public void Reset()
        {
            // Initialize first guarantees that every child exists, so the Reset calls below cannot
            // hit null.
            Initialize();
            styles.window.Reset();
            styles.grid.Reset();
            styles.radItem.Reset();
            styles.chart.Reset();
            styles.mainForm.Reset();
            styles.datePicker.Reset();
        }
    }
}
