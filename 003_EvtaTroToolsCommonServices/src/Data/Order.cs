using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.Data
{
    /// <summary>
    /// An order a tool asks for: a spot or forward (Cash, Forward) or an option of a symbol.
    /// </summary>
    public class Order
    {
        public string PersonNumber { get; set; }

        public string Symbol { get; set; }

        public BuySell BuySell { get; set; }

        public Types Type { get; set; }

        public DateTime Expiry { get; set; }

        public double Strike { get; set; }

        public int Quantity { get; set; }
    }

    /// <summary>
    /// The orders an order service placed and those it could not place.
    /// </summary>
    public class OrderPlacementResult
    {
        public readonly Order[] PlacedOrders;
        public readonly Order[] FailedOrders;

        public OrderPlacementResult(Order[] placedOrders, Order[] failedOrders)
        {
            PlacedOrders = placedOrders;
            FailedOrders = failedOrders;
        }
    }
}
