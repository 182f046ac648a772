using System.Collections.Generic;
using System.Linq;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;

namespace EvtaTro.Tools.MarginCalculator.UI.DevEx
{
    /// <summary>
    /// The margin an order would take: the host's margin calculator gives the account's balance
    /// after the order sold (bid) and bought (ask). Executing sends the order on its own side.
    /// </summary>
    public class MarginCalculatorViewModel : ViewModelBase
    {
        private readonly IEvtaTroTraderService m_Service;
        private readonly ILanguageService m_LanguageService;

        public MarginCalculatorViewModel(IEvtaTroTraderService service, ILanguageService languageService)
        {
            m_Service = service;
            m_LanguageService = languageService;
            Accounts = service.GetAccounts().Select(a => new LookUpEditItem<string>(a.PersonNumber.ToString(), a.PersonNumber.ToString())).ToArray();
            Symbols = service.GetSymbols().Select((s, i) => new SymbolData(s, i)).ToArray();
        }

        public LookUpEditItem<string>[] Accounts { get; }

        public SymbolData[] Symbols { get; }

        public Order Order { get; } = new Order { Type = Types.Call, Quantity = 1 };

        public IBTAccountBalanceInfo BidBalance { get; private set; }

        public IBTAccountBalanceInfo AskBalance { get; private set; }

        public void Calculate()
        {
            m_Service.CalculateMargin(Order.PersonNumber, new[] { Side(BuySell.Sell) }, new[] { Side(BuySell.Buy) }, out var bid, out var ask);
            BidBalance = bid;
            AskBalance = ask;
        }

        /// <summary>The balance figures after a sell and after a buy, by row.</summary>
        public List<MarginRow> Rows
        {
            get
            {
                return new List<MarginRow>
                {
                    Row("label.initial.margin.titlecase", b => b.InitialMargin),
                    Row("label.cash.excess.titlecase", b => b.CashExcess),
                    Row("label.end.balance.titlecase", b => b.EndBalance),
                    Row("label.credit.line.titlecase", b => b.CreditLine),
                    Row("label.margin.percent.titlecase", b => b.GetCurrentLiquidityInfo()?.MarginPercent ?? 0)
                };
            }
        }

        public override void ExecuteOrders()
        {
            m_Service.ExecuteOrders(new[] { Side(Order.BuySell) });
        }

        private Order Side(BuySell side)
        {
            return new Order { PersonNumber = Order.PersonNumber, Symbol = Order.Symbol, BuySell = side, Type = Order.Type, Expiry = Order.Expiry, Strike = Order.Strike, Quantity = Order.Quantity };
        }

        private MarginRow Row(string key, System.Func<IBTAccountBalanceInfo, double> figure)
        {
            return new MarginRow
            {
                Item = m_LanguageService.GetString(key),
                Sell = BidBalance == null ? (double?)null : figure(BidBalance),
                Buy = AskBalance == null ? (double?)null : figure(AskBalance)
            };
        }
    }

    public class MarginRow
    {
        public string Item { get; set; }

        public double? Sell { get; set; }

        public double? Buy { get; set; }
    }
}
