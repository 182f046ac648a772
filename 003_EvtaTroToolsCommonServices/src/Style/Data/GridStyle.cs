using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    /// <summary>
    /// Styles for RadGridView and all its items (cells, etc). This is a one stop shop for ALL RadGrid addons.
    /// This class includes styles for RadPropertyGrid, RadDateTimePicker, RadDropdowns (ie colors and font in
    /// combos, Tooltips, GridCells, Headers, etc.
    /// </summary>
    public class GridStyle : IStyle
    {
        public XmlFont fontHeader { get; set; }

        public XmlFont fontRow { get; set; }

        public XmlFont fontCaptionColumn { get; set; }

        public XmlColor backColorHeaderTop { get; set; }

        public XmlColor backColorHeaderBottom { get; set; }

        public XmlColor backColorHeaderPanel { get; set; }

        public XmlColor backColorEvenRowTop { get; set; }

        public XmlColor backColorOddRowTop { get; set; }

        public XmlColor mouseOverHighlightColorTop { get; set; }

        public XmlColor backColorEvenRowBottom { get; set; }

        public XmlColor backColorOddRowBottom { get; set; }

        public XmlColor mouseOverHighlightColorBottom { get; set; }

        public XmlColor backColorEmpty { get; set; }

        public XmlColor backColorCaptionColumn { get; set; }

        public XmlColor foreColorErrorCell { get; set; }

        /// <summary>
        /// XML Element name
        /// </summary>
        public string XmlElement { get { return "grid"; } }


        #region Interface IStyle methods

        /// <summary>
        /// Initialize to be called after xml document is loaded or built. It is this method's responsibility
        /// to make sure that no data elements are NULL.  If XML data is missing, this must have default
        /// values for any null element.  Null elements are created iff this method is used to set default
        /// values for them.
        /// </summary>
        public void Initialize()
        {
            // 8.25 points is the common Windows Forms default font size; the header font also
            // supplies CommonStyle.mainFont and mainColor.
            fontHeader = fontHeader ?? new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point);
            fontHeader.foreColor = fontHeader.foreColor ?? new XmlColor(Color.Black);

            fontRow = fontRow ?? new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point);
            fontRow.foreColor = fontRow.foreColor ?? new XmlColor(Color.Black);

            fontCaptionColumn = fontCaptionColumn ?? new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point);
            fontCaptionColumn.foreColor = fontCaptionColumn.foreColor ?? new XmlColor(Color.Black);

            // Alpha is the first argument, so 255 makes these gradient stops fully opaque.
            backColorHeaderTop = backColorHeaderTop ?? new XmlColor(255, 240, 238, 255);
            backColorHeaderBottom = backColorHeaderBottom ?? new XmlColor(255, 240, 238, 255);
            // Color.Empty is not a real colour; renderers generally treat it as "not set" rather
            // than as black.
            backColorHeaderPanel = backColorHeaderPanel ?? new XmlColor(Color.Empty);
            backColorEvenRowTop = backColorEvenRowTop ?? new XmlColor(255, 222, 250, 218);
            backColorEvenRowBottom = backColorEvenRowBottom ?? new XmlColor(255, 222, 250, 218);
            backColorOddRowTop = backColorOddRowTop ?? new XmlColor(255, 222, 255, 213);
            backColorOddRowBottom = backColorOddRowBottom ?? new XmlColor(255, 222, 255, 213);
            mouseOverHighlightColorTop = mouseOverHighlightColorTop ?? new XmlColor(255, 100, 255, 139);
            mouseOverHighlightColorBottom = mouseOverHighlightColorBottom ?? new XmlColor(255, 100, 255, 139);

            backColorEmpty = backColorEmpty ?? new XmlColor(SystemColors.Control);
            backColorCaptionColumn = backColorCaptionColumn ?? new XmlColor(SystemColors.Control);

            foreColorErrorCell = foreColorErrorCell ?? new XmlColor(Color.Red);
        }

        /// <summary>
        /// Called when the data is missing or corrupt.  This will force the object into a
        /// sensible default state with defaults for each data element
        /// </summary>
        public void Reset()
        {
            // Because Reset overwrites every member, it must list the same defaults as Initialize
            // or the two fallbacks will disagree.
            Initialize();
            fontHeader = new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, Color.Black);
            fontRow = new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, Color.Black);
            fontCaptionColumn = new XmlFont("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, Color.Black);

            backColorHeaderTop = new XmlColor(255, 240, 238, 255);
            backColorHeaderBottom = new XmlColor(255, 240, 238, 255);
            backColorHeaderPanel = new XmlColor(Color.Empty);
            backColorEvenRowTop = new XmlColor(255, 222, 250, 218);
            backColorEvenRowBottom = new XmlColor(255, 222, 250, 218);
            backColorOddRowTop = new XmlColor(255, 222, 255, 213);
            backColorOddRowBottom = new XmlColor(255, 222, 255, 213);
            mouseOverHighlightColorTop = new XmlColor(255, 100, 255, 139);
            mouseOverHighlightColorBottom = new XmlColor(255, 100, 255, 139);
            backColorEmpty = new XmlColor(SystemColors.Control);
            backColorCaptionColumn = new XmlColor(SystemColors.Control);
            foreColorErrorCell = new XmlColor(Color.Red);
        }

        #endregion
    }
}
