using System;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Utilities.Extensions;
using EvtaTro.Tools.Common.ViewModel;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.OptionCalculator.UI.DevEx
{
    /// <summary>
    /// An option priced from its inputs by the prices library's option quote: the symbol's
    /// settings give the defaults (volatility and rates for the strike and expiry), spot,
    /// volatility and rates may then be set by hand. Executing sends the option as an order.
    /// </summary>
    public class OptionCalculatorViewModel : ViewModelBase
    {
        private readonly IEvtaTroTraderService m_Service;
        private ICompanyPrices m_Prices;

        public OptionCalculatorViewModel(IEvtaTroTraderService service)
        {
            m_Service = service;
            Symbols = service.GetSymbols().Select((s, i) => new SymbolData(s, i)).ToArray();
        }

        public SymbolData[] Symbols { get; }

        public TenorData[] Expiries { get; private set; }

        public string Symbol { get; private set; }

        public int Decimals { get; private set; }

        public Types Type { get; set; } = Types.Call;

        public BuySell BuySell { get; set; }

        public DateTime Expiry { get; set; }

        public double Strike { get; set; }

        public int Quantity { get; set; } = 1;

        public double Spot { get; set; }

        public double Volatility { get; set; }

        public double Domestic { get; set; }

        public double Foreign { get; set; }

        public double Premium { get; private set; }

        public double Amount { get; private set; }

        public double Delta { get; private set; }

        public double Gamma { get; private set; }

        public double Vega { get; private set; }

        public double Theta { get; private set; }

        public double Days { get; private set; }

        /// <summary>The symbol's expiries, its mid price as spot and the nearest strike.</summary>
        public void SelectSymbol(string symbol)
        {
            Symbol = symbol;
            m_Prices = m_Service.GetCurrentPrice(symbol);
            Expiries = m_Prices.GetExpiries(m_Service.GetServerTime());
            Expiry = Expiries.Length > 0 ? Expiries[0].Value : m_Service.GetServerToday();
            Decimals = m_Prices.Symbol.DecimalPlaces;
            Spot = Math.Round(m_Prices.Prices.get_PriceData(PriceValueTypes.Mid), Decimals);
            Strike = Math.Round(Spot, Decimals - 2);
            Defaults();
        }

        /// <summary>The volatility and rates the settings give the option.</summary>
        public void Defaults()
        {
            var quote = Quote();
            ((IOptionQuote)quote).PriceDataUnrounded(PriceValueTypes.Mid);
            Volatility = quote.VolatilityUsed(PriceValueTypes.Mid);
            var rates = quote.IRUsed(PriceValueTypes.Mid);
            Domestic = rates?.Domestic ?? 0;
            Foreign = rates?.Foreign ?? 0;
        }

        public void Calculate()
        {
            var quote = Quote();
            quote.OverrideUnderlyingValue = Spot;
            quote.OverrideVolatility = Volatility;
            quote.OverrideDomesticInterest = Domestic;
            quote.OverrideForeignInterest = Foreign;
            IOptionQuote q = quote;
            Premium = q.PriceDataUnrounded(PriceValueTypes.Mid);
            Amount = Premium * Quantity * m_Service.GetContractSize(string.Empty, Symbol);
            Delta = q.GreekData(GreekValueTypes.Delta);
            Gamma = q.GreekData(GreekValueTypes.Gamma);
            Vega = q.GreekData(GreekValueTypes.Vega);
            Theta = q.GreekData(GreekValueTypes.Theta);
            Days = q.DaysToExpire;
        }

        public override void ExecuteOrders()
        {
            m_Service.ExecuteOrders(new[] { new Order { Symbol = Symbol, BuySell = BuySell, Type = Type, Expiry = Expiry, Strike = Strike, Quantity = Quantity } });
        }

        private COptionQuote Quote()
        {
            return new COptionQuote(ref m_Prices, m_Service.GetServerTime()) { OptionType = Type.ToOptionType(), StrikePrice = Strike, ExpirationDate = Expiry };
        }
    }
}
