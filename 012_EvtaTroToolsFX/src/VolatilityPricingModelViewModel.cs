using System;
using System.Collections.Generic;
using System.Linq;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Utilities.Extensions;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx
{
    /// <summary>
    /// The volatility smile of a symbol's pricing settings for an expiry: the volatility the
    /// option quote uses at strikes from 10% below to 10% above spot, with call and put premiums
    /// and the call's delta.
    /// </summary>
    public class VolatilityPricingModelViewModel
    {
        private readonly IEvtaTroTraderService m_Service;
        private ICompanyPrices m_Prices;

        public VolatilityPricingModelViewModel(IEvtaTroTraderService service)
        {
            m_Service = service;
            Symbols = service.GetSymbols().Select((s, i) => new SymbolData(s, i)).ToArray();
        }

        public SymbolData[] Symbols { get; }

        public TenorData[] Expiries { get; private set; }

        public DateTime Expiry { get; set; }

        public List<SmilePoint> Points { get; private set; } = new List<SmilePoint>();

        public void SelectSymbol(string symbol)
        {
            m_Prices = m_Service.GetCurrentPrice(symbol);
            Expiries = m_Prices.GetExpiries(m_Service.GetServerTime());
            Expiry = Expiries.Length > 0 ? Expiries[0].Value : m_Service.GetServerToday();
        }

        public void Calculate()
        {
            double spot = m_Prices.Prices.get_PriceData(PriceValueTypes.Mid);
            int decimals = m_Prices.Symbol.DecimalPlaces;
            var quote = new COptionQuote(ref m_Prices, m_Service.GetServerTime()) { ExpirationDate = Expiry };
            IOptionQuote q = quote;
            Points = Enumerable.Range(-10, 21).Select(step =>
            {
                quote.StrikePrice = Math.Round(spot * (1 + step / 100.0), decimals);
                quote.OptionType = fxbOptionType.Put;
                double put = q.PriceDataUnrounded(PriceValueTypes.Mid);
                quote.OptionType = fxbOptionType.Call_;
                double call = q.PriceDataUnrounded(PriceValueTypes.Mid);
                return new SmilePoint
                {
                    Strike = quote.StrikePrice,
                    Volatility = quote.VolatilityUsed(PriceValueTypes.Mid),
                    Call = call,
                    Put = put,
                    Delta = q.GreekData(GreekValueTypes.Delta)
                };
            }).ToList();
        }
    }

    public class SmilePoint
    {
        public double Strike { get; set; }

        public double Volatility { get; set; }

        public double Call { get; set; }

        public double Put { get; set; }

        public double Delta { get; set; }
    }
}
