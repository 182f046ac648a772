using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Utilities.Extensions;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
    /// <summary>
    /// The profit or loss of a strategy's legs: a row per underlying price, from the at-the-money
    /// strike in strike increments either way, and a column per date, from now to the expiry in
    /// nine steps; the legs are priced by the prices library at the state's rates, and what they
    /// cost at the last price now is taken off. TargetPriceRow is the row nearest the last price.
    /// </summary>
    public class AnalysisTable : DataTable
    {
        public const int ValueColumns = 9;
        private const int StepsEachWay = 10;
        private readonly string[] m_Captions;

        public AnalysisTable(Order[] legs, ICompanyPrices prices, StrategyOptimizerViewModelState state, DateTime now, DateTime expiry, string dateFormat)
        {
            Columns.Add("Underlying", typeof(double));
            var dates = Enumerable.Range(1, ValueColumns).Select(i => now.AddTicks((expiry - now).Ticks * i / ValueColumns)).ToArray();
            m_Captions = dates.Select(d => d.ToString(dateFormat)).ToArray();
            for (int i = 1; i <= ValueColumns; i++)
                Columns.Add("Value" + i, typeof(double));

            var quotes = legs.Select(leg => Quote(leg, prices, now, state)).ToArray();
            double cost = Value(legs, quotes, now, state.Last);
            double nearest = double.MaxValue;
            for (int step = -StepsEachWay; step <= StepsEachWay; step++)
            {
                double underlying = Math.Round(state.AtTheMoneyStrike + step * state.StrikeIncrement, 10);
                var row = NewRow();
                row[0] = underlying;
                for (int i = 0; i < ValueColumns; i++)
                    row[i + 1] = (Value(legs, quotes, dates[i], underlying) - cost) * state.Factor;
                Rows.Add(row);
                if (Math.Abs(underlying - state.Last) < nearest)
                {
                    nearest = Math.Abs(underlying - state.Last);
                    TargetPriceRow = Rows.Count - 1;
                }
            }
        }

        public int TargetPriceRow { get; }

        public string GetValueColumnCaption(int index)
        {
            return m_Captions[index];
        }

        private static IOptionQuote Quote(Order leg, ICompanyPrices prices, DateTime now, StrategyOptimizerViewModelState state)
        {
            if (!leg.Type.IsOption())
                return null;
            return new COptionQuote(ref prices, now)
            {
                OptionType = leg.Type.ToOptionType(),
                StrikePrice = leg.Strike,
                ExpirationDate = leg.Expiry,
                OverrideDomesticInterest = state.Domestic,
                OverrideForeignInterest = state.Foreign
            };
        }

        /// <summary>What the legs are worth on the date at the underlying price, spot legs at that price.</summary>
        private static double Value(IList<Order> legs, IList<IOptionQuote> quotes, DateTime date, double underlying)
        {
            double value = 0;
            for (int i = 0; i < legs.Count; i++)
            {
                double price = underlying;
                if (quotes[i] is COptionQuote quote)
                {
                    quote.OverrideDateOfOption = date;
                    quote.OverrideUnderlyingValue = underlying;
                    price = quotes[i].PriceDataUnrounded(PriceValueTypes.Mid);
                }
                value += (legs[i].BuySell == Common.UI.Data.BuySell.Buy ? 1 : -1) * legs[i].Quantity * price;
            }
            return value;
        }
    }
}
