using System;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Utilities.Extensions;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel
{
    /// <summary>
    /// A strategy on a symbol and expiry, its legs set around the at-the-money strike, and their
    /// analysis table; executing sends the legs as orders.
    /// </summary>
    public class StrategyOptimizerViewModel : ViewModelBase
    {
        /// <summary>
        /// Each leg: buy (+) or sell (-), call, put, the strike in increments from the at-the-money
        /// strike, F for the far expiry (twice as far away as the chosen one).
        /// </summary>
        private static readonly string[] LegCodes =
        {
            "+C0", "+P0", "-C0", "-P0", "+C0 -C1", "+P0 -P-1", "-C0 +C1", "-P0 +P-1",
            "+C0 +P0", "-C0 -P0", "+C1 +P-1", "-C1 -P-1", "-C0 +C0F", "-P0 +P0F", "+C0 -C0F", "+P0 -P0F"
        };

        private readonly IEvtaTroTraderService m_Service;
        private readonly ILanguageService m_LanguageService;
        private ICompanyPrices m_Prices;

        public StrategyOptimizerViewModel(IEvtaTroTraderService service, ILanguageService languageService)
        {
            m_Service = service;
            m_LanguageService = languageService;
            Symbols = service.GetSymbols().Select((s, i) => new SymbolData(s, i)).ToArray();
            Strategies = Enum.GetValues(typeof(Strategy)).Cast<Strategy>().Select(s => new StrategyData(languageService, s)).ToArray();
        }

        public SymbolData[] Symbols { get; }

        public StrategyData[] Strategies { get; }

        public TenorData[] Expiries { get; private set; }

        public string Symbol { get; private set; }

        public int PriceDecimals { get; private set; }

        public DateTime Expiry { get; set; }

        public Strategy Strategy { get; set; }

        public StrategyOptimizerViewModelState State { get; } = new StrategyOptimizerViewModelState();

        public AnalysisTable Table { get; private set; }

        public GuideViewModel Guide { get; set; }

        /// <summary>
        /// The symbol's expiries and, for the first, its last price, an increment of 500 points,
        /// the at-the-money strike, the rates of its pricing and the contract size as factor.
        /// </summary>
        public void SelectSymbol(string symbol)
        {
            Symbol = symbol;
            m_Prices = m_Service.GetCurrentPrice(symbol);
            DateTime now = m_Service.GetServerTime();
            Expiries = m_Prices.GetExpiries(now);
            Expiry = Expiries.Length > 0 ? Expiries[0].Value : now.Date;
            PriceDecimals = m_Prices.Symbol.DecimalPlaces;
            State.Last = Math.Round(m_Prices.Prices.get_PriceData(PriceValueTypes.Mid), PriceDecimals);
            State.StrikeIncrement = 500 * Math.Pow(10, -PriceDecimals);
            State.AtTheMoneyStrike = Math.Round(Math.Round(State.Last / State.StrikeIncrement) * State.StrikeIncrement, PriceDecimals);
            var quote = new COptionQuote(ref m_Prices, now) { ExpirationDate = Expiry, StrikePrice = State.AtTheMoneyStrike };
            ((IOptionQuote)quote).PriceDataUnrounded(PriceValueTypes.Mid);
            var rates = quote.IRUsed(PriceValueTypes.Mid);
            State.Domestic = rates?.Domestic ?? 0;
            State.Foreign = rates?.Foreign ?? 0;
            State.Factor = m_Service.GetContractSize(string.Empty, symbol);
        }

        public void Calculate()
        {
            Table = new AnalysisTable(Legs(), m_Prices, State, m_Service.GetServerTime(), Expiry, m_LanguageService.GetString("other.format.option.sheet.date.pattern"));
        }

        public Order[] Legs()
        {
            return LegCodes[(int)Strategy].Split(' ').Select(code => new Order
            {
                Symbol = Symbol,
                BuySell = code[0] == '+' ? BuySell.Buy : BuySell.Sell,
                Type = code[1] == 'C' ? Types.Call : Types.Put,
                Strike = Math.Round(State.AtTheMoneyStrike + int.Parse(code.Substring(2).TrimEnd('F')) * State.StrikeIncrement, PriceDecimals),
                Expiry = code.EndsWith("F") ? Expiry.AddTicks((Expiry - m_Service.GetServerTime().Date).Ticks) : Expiry,
                Quantity = 1
            }).ToArray();
        }

        public override void ExecuteOrders()
        {
            m_Service.ExecuteOrders(Legs());
        }
    }
}
