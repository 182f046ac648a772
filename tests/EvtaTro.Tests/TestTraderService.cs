using System;
using System.Collections.Generic;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tests
{
    /// <summary>
    /// The host as the tools' tests need it: a clock, EURUSD company prices made the way the
    /// prices library reads them (calendar FXCMD.fx beside FxBPrices.dll), no accounts, and the
    /// orders the tools send.
    /// </summary>
    public class TestTraderService : IEvtaTroTraderService
    {
        public static readonly DateTime Trade = new DateTime(2025, 3, 4, 15, 0, 0);
        public static readonly DateTime Expiry = new DateTime(2025, 6, 4);
        private static readonly CFXCalendar Calendar = new CFXCalendar(true);

        public DateTime ServerTime = Trade;
        public readonly List<Order> ExecutedOrders = new List<Order>();

        public event EventHandler Execute { add { } remove { } }

        public DateTime GetServerTime() => ServerTime;

        public DateTime GetServerToday() => ServerTime.Date;

        public IEnumerable<accountInfoStruct> GetAccounts() => new accountInfoStruct[0];

        public IBTAccount GetAccount(string personNumber) => null;

        public IEnumerable<string> GetSymbols() => new[] { "EURUSD" };

        public long GetContractSize(string personNumber, string symbol) => 100000;

        public void CalculateMargin(string personNumber, Order[] sellOrders, Order[] buyOrders, out IBTAccountBalanceInfo bidBalanceInfo, out IBTAccountBalanceInfo askBalanceInfo)
        {
            throw new NotSupportedException();
        }

        public void ExecuteOrders(Order[] orders) => ExecutedOrders.AddRange(orders);

        /// <summary>EURUSD at 1.0995/1.1005 with a 10% volatility for Expiry, entered at Trade.</summary>
        public ICompanyPrices GetCurrentPrice(string symbol)
        {
            IFxBPricesRemote2 remote = new Remote();
            ICompanyPricesCollection collection = new CCompanyPricesCol(ref remote, false);
            collection.ImportXml("<CompanyPricesCol><CompanyPrices Account=\"1001\" Symbol=\"EURUSD\"></CompanyPrices></CompanyPricesCol>");
            ICompanyPrices prices = collection.get_Item(1);
            ICompanySettings model = new CCompanySettings(prices);
            var settings = new CPricesSettings(prices, prices.Calendar) { EntryDate = Trade.Date, ExpirationDate = Expiry };
            settings.set_SettingsData(SettingValueTypes.AtmVolatility, 0.1);
            settings.set_SettingsData(SettingValueTypes.PutSkew, 0.01);
            model.Add(settings);
            prices.SettingsModels.Add(model);
            var spot = new CPrices(null);
            spot.set_PriceData(PriceValueTypes.Bid, 1.0995);
            spot.set_PriceData(PriceValueTypes.Ask, 1.1005);
            prices.Prices = spot;
            return prices;
        }

        private class Remote : IFxBPricesRemote2
        {
            public IBridgeTrader BridgeTraderLink => null;

            public IFXCalendar Calendar => TestTraderService.Calendar;

            public ISymbolCollection GetAllSymbols()
            {
                return new CSymbolCollection(new[] { new CSymbol(new SymbolRecord { Symbol = "EURUSD", SymbolLongName = "EUR/USD", CCY1 = "EUR", CCY2 = "USD", DecimalPlaces = 5 }) });
            }

            public IPrices GetExchangeRate(string symbol, string baseCurrency, DateTime dateRequest)
            {
                throw new NotSupportedException();
            }
        }
    }

    /// <summary>Texts are their keys.</summary>
    public class TestLanguageService : ILanguageService
    {
        public event EventHandler CultureChanged { add { } remove { } }

        public System.Globalization.CultureInfo CurrentCulture => System.Globalization.CultureInfo.InvariantCulture;

        public string GetString(string key) => key;

        public void ApplyCulture()
        {
        }

        public void ChangeCulture(string cultureName)
        {
        }
    }
}
