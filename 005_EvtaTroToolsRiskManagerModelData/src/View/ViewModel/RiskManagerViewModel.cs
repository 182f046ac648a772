using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Utilities.Extensions;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.Data;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.RiskManager.View.ViewModel
{
    /// <summary>
    /// The risk of an account: its open positions as the server values them, the simulated
    /// positions the user adds, and the totals of each and of both. Executing sends the simulated
    /// positions as orders, if there are any.
    /// </summary>
    public class RiskManagerViewModel : ViewModelBase, IPositionsTableInfoProvider
    {
        private readonly IEvtaTroTraderService m_Service;
        private readonly List<string> m_Symbols;
        private readonly List<accountInfoStruct> m_Accounts;
        private List<PositionsTableRow> m_ActualRows = new List<PositionsTableRow>();

        public RiskManagerViewModel(IEvtaTroTraderService service, ILanguageService languageService)
        {
            m_Service = service;
            m_Symbols = service.GetSymbols().ToList();
            m_Accounts = service.GetAccounts().ToList();
            GridSymbols = m_Symbols.Select((s, i) => new SymbolData(s, i)).ToArray();
            BuySellItems = TypeData.BuySellItems(languageService);
            TypesItems = TypeData.Items(languageService, Types.Call, Types.Put, Types.Cash, Types.Forward);
        }

        public string PersonNumber { get; private set; }

        public List<PositionsTableRow> SimulatedRows { get; } = new List<PositionsTableRow>();

        public PositionsTableView ActualView { get; private set; }

        public PositionsTableView SimulatedView { get; private set; }

        public TenorData[] Tenors { get; private set; }

        public SymbolData[] GridSymbols { get; }

        public IEnumerable<LookUpEditItem<BuySell>> BuySellItems { get; }

        public LookUpEditItem<Types>[] TypesItems { get; }

        public OfficeData[] Offices
        {
            get { return m_Accounts.Select(a => (long)a.OfficeNumber).Distinct().Select(o => new OfficeData(o.ToString(), o)).ToArray(); }
        }

        public CustomerData[] GetCustomers(long office)
        {
            return m_Accounts.Where(a => a.OfficeNumber == office).Select(a => new CustomerData(a.PersonNumber.ToString(), a.PersonNumber)).ToArray();
        }

        /// <summary>The expiries of the first symbol.</summary>
        public void CreateSimulatedTenors()
        {
            Tenors = m_Symbols.Count == 0 ? new TenorData[0] : m_Service.GetCurrentPrice(m_Symbols[0]).GetExpiries(m_Service.GetServerTime());
        }

        /// <summary>
        /// Reads the account's filled open positions (not its waiting orders) and values them: symbol as the tool's symbols name it,
        /// the server's fill, offset, P/L and greeks, the premium as a simulated row's.
        /// </summary>
        public void LoadAccount(string personNumber)
        {
            PersonNumber = personNumber;
            m_ActualRows = new List<PositionsTableRow>();
            IBTAccount account = m_Service.GetAccount(personNumber);
            foreach (IBTOpenPosition p in ((IEnumerable)account?.OpenPositions() ?? new object[0]).Cast<IBTOpenPosition>().Where(p => p.isFilled))
            {
                var position = new Position
                {
                    Symbol = m_Service.GetCurrentPrice(p.Product).Symbol.Symbol,
                    BuySell = p.isBuy ? BuySell.Buy : BuySell.Sell,
                    Type = p.isCall ? Types.Call : p.isPut ? Types.Put : p.isSpot ? Types.Cash : Types.Forward,
                    Quantity = p.Quantity
                };
                if (p.isOption)
                {
                    position.Expiry = p.ExpirationDate;
                    position.Strike = p.Strike;
                }
                m_ActualRows.Add(CreateRow(position, p.Quantity * p.ContractSize));
                position.Filled = p.Filled;
                position.Offset = p.Offset;
                position.PL = p.PnL;
                position.Delta = p.GreekData(GreekValueTypes.Delta);
                position.Gamma = p.GreekData(GreekValueTypes.Gamma);
                position.Theta = p.GreekData(GreekValueTypes.Theta);
                position.Vega = p.GreekData(GreekValueTypes.Vega);
            }
            Recalculate();
        }

        /// <summary>A simulated call on the first symbol, at the money, for the first tenor.</summary>
        public void AddSimulated()
        {
            if (m_Symbols.Count == 0)
                return;
            var prices = m_Service.GetCurrentPrice(m_Symbols[0]);
            var position = new Position
            {
                Symbol = m_Symbols[0],
                BuySell = BuySell.Buy,
                Type = Types.Call,
                Quantity = 1,
                Expiry = Tenors?.FirstOrDefault()?.Value,
                Strike = Math.Round(prices.Prices.get_PriceData(PriceValueTypes.Mid), prices.Symbol.DecimalPlaces)
            };
            SimulatedRows.Add(new PositionsTableRow(position, 0, prices.Symbol.DecimalPlaces));
            Recalculate();
        }

        /// <summary>Values the simulated rows as edited and builds both tables with their totals.</summary>
        public void Recalculate()
        {
            foreach (var row in SimulatedRows)
            {
                row.Position.Symbol = row.Symbol.HasValue ? m_Symbols[row.Symbol.Value] : null;
                if (row.Position.Symbol != null)
                    RiskCalculator.Price(row.Position, m_Service.GetCurrentPrice(row.Position.Symbol), Amount(row.Position), m_Service.GetServerTime());
            }
            ActualView = new PositionsTableView(m_ActualRows, Total(m_ActualRows), null, null);
            SimulatedView = new PositionsTableView(SimulatedRows, null, Total(SimulatedRows), Total(m_ActualRows.Concat(SimulatedRows)));
        }

        public override void ExecuteOrders()
        {
            var orders = SimulatedRows.Where(r => r.Position.Symbol != null).Select(r => new Order
            {
                PersonNumber = PersonNumber,
                Symbol = r.Position.Symbol,
                BuySell = r.BS ?? BuySell.Buy,
                Type = r.Type ?? Types.Cash,
                Expiry = r.Expiry ?? DateTime.MinValue,
                Strike = r.Strike ?? 0,
                Quantity = (int)(r.Quantity ?? 0)
            }).ToArray();
            if (orders.Length > 0)
                m_Service.ExecuteOrders(orders);
        }

        private double Amount(Position position)
        {
            return (position.Quantity ?? 0) * m_Service.GetContractSize(PersonNumber, position.Symbol);
        }

        private PositionsTableRow CreateRow(Position position, double amount)
        {
            var prices = m_Service.GetCurrentPrice(position.Symbol);
            RiskCalculator.Price(position, prices, amount, m_Service.GetServerTime());
            return new PositionsTableRow(position, m_Symbols.IndexOf(position.Symbol), prices.Symbol.DecimalPlaces);
        }

        private PositionsTableRow Total(IEnumerable<PositionsTableRow> rows)
        {
            var total = RiskCalculator.Total(rows.Select(r => r.Position));
            int symbol = m_Symbols.IndexOf(total.Symbol);
            return new PositionsTableRow(total, symbol < 0 ? (int?)null : symbol, rows.Select(r => r.SymbolPriceDecimalPlaces).FirstOrDefault());
        }
    }
}
