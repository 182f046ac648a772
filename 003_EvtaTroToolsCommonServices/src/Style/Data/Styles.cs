/*
 * Groups the style sections into one object. The property names window and radItem match the
 * XmlElement names their style classes return.
 */
namespace EvtaTro.Tools.Common.Services.Style.Data
{
    public class Styles
    {
        public WindowStyle window { get; set; }
        public GridStyle grid { get; set; }
        public RadItemStyle radItem { get; set; }
        public ChartStyle chart { get; set; }
        public MainFormStyle mainForm { get; set; }
        public DatePickerStyle datePicker { get; set; }
    }
}
