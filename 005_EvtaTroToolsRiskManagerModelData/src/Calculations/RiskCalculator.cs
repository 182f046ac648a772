using System;
using System.Collections.Generic;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Utilities.Extensions;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
    /// <summary>
    /// The risk of a position on the symbol's prices, through the option quote of the prices
    /// library: greeks signed as the trader sees them (as the server's open positions sign them),
    /// premium and intrinsic value, all for the whole amount, priced at the server's time.
    /// </summary>
    public static class RiskCalculator
    {
        public static void Price(Position position, ICompanyPrices prices, double amount, DateTime now)
        {
            bool buy = position.BuySell != BuySell.Sell;
            int side = buy ? 1 : -1;
            PriceValueTypes entry = buy ? PriceValueTypes.Ask : PriceValueTypes.Bid;
            PriceValueTypes exit = buy ? PriceValueTypes.Bid : PriceValueTypes.Ask;
            try
            {
                if (position.Type.HasValue && position.Type.Value.IsOption())
                {
                    using (var quote = new COptionQuote(ref prices, now))
                    {
                        quote.OptionType = position.Type.Value.ToOptionType();
                        quote.StrikePrice = position.Strike ?? 0;
                        quote.ExpirationDate = (position.Expiry ?? DateTime.MinValue).Date;
                        IOptionQuote q = quote;
                        bool put = position.Type == Types.Put;
                        position.Filled = q.PriceData(entry);
                        position.Offset = q.PriceData(exit);
                        position.Delta = (buy ^ put ? 1 : -1) * Math.Abs(q.GreekDataRaw(GreekValueTypes.Delta, entry)) * amount;
                        position.Gamma = side * Math.Abs(q.GreekDataRaw(GreekValueTypes.Gamma, entry)) * amount;
                        position.Vega = side * Math.Abs(q.GreekDataRaw(GreekValueTypes.Vega, entry)) * amount;
                        position.Theta = -side * Math.Abs(q.GreekDataRaw(GreekValueTypes.Theta, entry)) * amount;
                        position.Premium = position.Filled.Value * amount;
                        position.Intrinsic = q.SpotIntrinsicValue(entry) * amount;
                        position.HasErrors = q.Status(entry) != PriceDataStatus.Valid;
                    }
                }
                else
                {
                    position.Filled = prices.Prices.get_PriceData(entry);
                    position.Offset = prices.Prices.get_PriceData(exit);
                    position.Delta = side * amount;
                    position.Gamma = position.Vega = position.Theta = position.Premium = position.Intrinsic = 0;
                    position.HasErrors = false;
                }
                position.PL = side * (position.Offset.Value - position.Filled.Value) * amount;
            }
            catch (Exception)
            {
                position.HasErrors = true;
            }
        }

        /// <summary>
        /// The sums of the positions' risk; the total's symbol is theirs when they share one.
        /// </summary>
        public static Position Total(IEnumerable<Position> positions)
        {
            var list = positions.ToList();
            var symbols = list.Select(p => p.Symbol).Distinct().ToList();
            return new Position
            {
                Symbol = symbols.Count == 1 ? symbols[0] : null,
                Delta = list.Sum(p => p.Delta),
                Gamma = list.Sum(p => p.Gamma),
                Theta = list.Sum(p => p.Theta),
                Vega = list.Sum(p => p.Vega),
                Premium = list.Sum(p => p.Premium),
                Intrinsic = list.Sum(p => p.Intrinsic),
                PL = list.Sum(p => p.PL),
                HasErrors = list.Any(p => p.HasErrors)
            };
        }
    }
}
