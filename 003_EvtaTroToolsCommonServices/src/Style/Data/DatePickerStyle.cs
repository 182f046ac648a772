using System.Drawing;
using System.Windows.Forms;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    public class DatePickerStyle : IStyle
    {
        /// <summary>
        /// Section name under PTWorkspace/styles; renaming it orphans the data already saved in
        /// existing files.
        /// </summary>
        public string XmlElement { get { return "datePicker"; } }

        public XmlColor headerForeColor { get; set; }

        public XmlColor headerBackColor { get; set; }

        public XmlColor borderColor { get; set; }

        public XmlColor dayCellForeColor { get; set; }

        public XmlColor dayCellHoverBackColor { get; set; }

        public XmlColor dayCellSelectedBackColor { get; set; }

        public XmlColor contentBackColor { get; set; }

        public XmlColor todayButtonForeColor { get; set; }

        public XmlColor todayButtonBackColor { get; set; }

        public XmlColor todayCellBorderColor { get; set; }


        #region Interface IStyle methods

        /// <summary>
        /// Initialize to be called after xml document is loaded or built. It is this method's responsibility
        /// to make sure that no data elements are NULL.  If XML data is missing, this must have default
        /// values for any null element.  Null elements are created iff this method is used to set default
        /// values for them.
        /// </summary>
        public void Initialize()
        {
            headerForeColor = headerForeColor ?? new XmlColor(Color.Black);
            headerBackColor = headerBackColor ?? new XmlColor(Color.White);
            borderColor = borderColor ?? new XmlColor(Color.Black);
            dayCellForeColor = dayCellForeColor ?? new XmlColor(Color.Black);
            dayCellHoverBackColor = dayCellHoverBackColor ?? new XmlColor(Color.Green);
            dayCellSelectedBackColor = dayCellSelectedBackColor ?? new XmlColor(Color.Red);
            contentBackColor = contentBackColor ?? new XmlColor(Color.White);
            todayButtonForeColor = todayButtonForeColor ?? new XmlColor(Color.Black);
            // SystemColors.ButtonFace follows the Windows theme, so this default can differ from
            // one machine to another.
            todayButtonBackColor = todayButtonBackColor ?? new XmlColor(SystemColors.ButtonFace);
            todayCellBorderColor = todayCellBorderColor ?? new XmlColor(Color.Red);
        }


        /// <summary>
        /// Called when the data is missing or corrupt.  This will force the object into a
        /// sensible default state with defaults for each data element
        /// </summary>
        public void Reset()
        {
            // Every member is reassigned below, so this call has no effect on the end state; the
            // values listed must match Initialize.
            Initialize();
            headerForeColor = new XmlColor(Color.Black);
            headerBackColor = new XmlColor(Color.White);
            borderColor = new XmlColor(Color.Black);
            dayCellForeColor = new XmlColor(Color.Black);
            dayCellHoverBackColor = new XmlColor(Color.Green);
            dayCellSelectedBackColor = new XmlColor(Color.Red);
            contentBackColor = new XmlColor(Color.White);
            todayButtonForeColor = new XmlColor(Color.Black);
            todayButtonBackColor = new XmlColor(SystemColors.ButtonFace);

            todayCellBorderColor = new XmlColor(Color.Red);
        }

        #endregion
    }
}
