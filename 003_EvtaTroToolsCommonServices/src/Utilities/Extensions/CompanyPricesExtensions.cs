using System;
using System.Linq;
using EvtaTro.Tools.Common.UI.Data;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.Common.Utilities.Extensions
{
    public static class CompanyPricesExtensions
    {
        private static readonly string[] Tenors = { "1W", "2W", "1M", "2M", "3M", "6M", "9M", "1Y" };

        /// <summary>
        /// The expiries the pricing settings hold after now; without any, those of the usual
        /// tenors on the symbol's calendar.
        /// </summary>
        public static TenorData[] GetExpiries(this ICompanyPrices prices, DateTime now)
        {
            var expiries = prices.Settings.Cast<IPricesSettings>().Select(s => s.ExpirationDate.Date).Where(d => d > now).Distinct().OrderBy(d => d)
                .Select(d => new TenorData(d.ToShortDateString(), d)).ToArray();
            return expiries.Length > 0 ? expiries : Tenors.Select(t => new TenorData(t, prices.Calendar.ExpiryDate(now, t, prices.Symbol.CCY1, prices.Symbol.CCY2).Date)).ToArray();
        }
    }
}
