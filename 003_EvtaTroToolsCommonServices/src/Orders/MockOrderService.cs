/*
 * Stands in for order placement: it reports that orders cannot be placed and returns two empty
 * order lists for any input.
 */
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Services.Orders
{
    public class MockOrderService : IOrderService
    {
        public bool CanPlaceOrders
        {
            get { return false; }
        }

        public OrderPlacementResult PlaceOrders(Order[] orders)
        {
            return new OrderPlacementResult(new Order[0], new Order[0]);
        }
    }
}
