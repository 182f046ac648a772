namespace EvtaTro.Tools.Common.Data
{
    public class Order
    {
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
