using System;

namespace EvtaTro.Tools.Common.UI.Helpers
{
    public static class FormatHelper
    {
        public static string FormatDouble(double value, int decimals)
        {
            return value.ToString("N" + decimals);
        }

        /// <summary>
        /// Small values (below the limit in size) read better with the symbol's decimals than with
        /// the column's whole numbers.
        /// </summary>
        public static bool UseSymbolDecimalFormat(double value, int limit)
        {
            return Math.Abs(value) < limit;
        }
    }
}
