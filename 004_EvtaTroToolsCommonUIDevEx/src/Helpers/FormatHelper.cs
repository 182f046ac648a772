using System.Globalization;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Number and date display formats of grid columns and editors.
    /// </summary>
    public static class FormatHelper
    {
        public static void SetColumnFormat(GridColumn column, DoubleFormat format)
        {
            SetDoubleFormat(column.DisplayFormat, format);
        }

        public static void SetLookUpEditFormat(LookUpEdit edit, DoubleFormat format)
        {
            SetDoubleFormat(edit.Properties.DisplayFormat, format);
        }

        public static void SetComboEditFormat(ComboBoxEdit edit, DoubleFormat format)
        {
            SetDoubleFormat(edit.Properties.DisplayFormat, format);
        }

        public static void SetDateEditFormat(RepositoryItemDateEdit edit, string format, CultureInfo cultureInfo)
        {
            edit.DisplayFormat.FormatType = FormatType.DateTime;
            edit.DisplayFormat.FormatString = format;
            edit.DisplayFormat.Format = cultureInfo;
        }

        /// <summary>
        /// Default shows the number as it is, the others with a fixed count of decimals and group
        /// separators.
        /// </summary>
        private static void SetDoubleFormat(FormatInfo formatInfo, DoubleFormat format)
        {
            switch (format)
            {
                case DoubleFormat.NO_DECIMAL:
                    formatInfo.FormatType = FormatType.Numeric;
                    formatInfo.FormatString = "n0";
                    break;
                case DoubleFormat.TWO_DECIMAL:
                    formatInfo.FormatType = FormatType.Numeric;
                    formatInfo.FormatString = "n2";
                    break;
                case DoubleFormat.FOUR_DECIMAL:
                    formatInfo.FormatType = FormatType.Numeric;
                    formatInfo.FormatString = "n4";
                    break;
                default:
                    formatInfo.FormatType = FormatType.None;
                    formatInfo.FormatString = string.Empty;
                    break;
            }
        }
    }
}
