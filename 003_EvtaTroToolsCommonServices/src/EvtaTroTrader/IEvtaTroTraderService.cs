using System;
using System.Collections.Generic;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Data;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    /// <summary>
    /// The trading server as the tools see it, handed in by the host program: its clock, the
    /// accounts with their positions, the prices of a symbol, the margin calculator and the orders.
    /// Execute fires with the host's orders (IOrders) that a tool's ExecuteOrders made.
    /// </summary>
    public interface IEvtaTroTraderService
    {
        event EventHandler Execute;

        DateTime GetServerTime();

        DateTime GetServerToday();

        /// <summary>The accounts the user may pick, each with its office.</summary>
        IEnumerable<accountInfoStruct> GetAccounts();

        /// <summary>An account with its open positions (IBTOpenPosition: greeks, offset, P&amp;L).</summary>
        IBTAccount GetAccount(string personNumber);

        IEnumerable<string> GetSymbols();

        /// <summary>Spot prices, pricing settings and calendar of a symbol.</summary>
        ICompanyPrices GetCurrentPrice(string symbol);

        long GetContractSize(string personNumber, string symbol);

        /// <summary>
        /// The account's balance with the orders added, from the host's margin calculator: after the
        /// sells (bid) and after the buys (ask).
        /// </summary>
        void CalculateMargin(string personNumber, Order[] sellOrders, Order[] buyOrders, out IBTAccountBalanceInfo bidBalanceInfo, out IBTAccountBalanceInfo askBalanceInfo);

        /// <summary>The host turns the orders into its own and raises Execute with them.</summary>
        void ExecuteOrders(Order[] orders);
    }
}
