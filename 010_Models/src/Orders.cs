using System;
using BridgeTraderInterfaces;

namespace Models
{
    /// <summary>
    /// An order placed from a quote view.
    /// </summary>
    public interface IPTOrder
    {
        Side Side { get; }

        Instrument Instrument { get; }

        BridgeTraderOrderType OrderType { get; }

        double Price { get; }

        /// <summary>
        /// True when the ticket is to open even where the order mode would send the order at once.
        /// </summary>
        bool ForceShowTicket { get; }

        /// <summary>
        /// The account the order is placed for.
        /// </summary>
        string Account { get; }
    }

    /// <summary>
    /// An order on an option: its call or put side and its strike.
    /// </summary>
    public interface IDerivativeOrder : IPTOrder
    {
        BridgeTraderOptionType OptionSide { get; }

        double Strike { get; }
    }

    /// <summary>
    /// Carries the order a quote view model's action produced.
    /// </summary>
    public class OrderArgs : EventArgs
    {
        public OrderArgs(IPTOrder order)
        {
            this.Order = order;
        }

        public IPTOrder Order
        {
            get;
            private set;
        }
    }
}
