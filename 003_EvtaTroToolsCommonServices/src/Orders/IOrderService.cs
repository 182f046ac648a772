using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Services.Orders
{
    public interface IOrderService
    {
        bool CanPlaceOrders { get; }
        OrderPlacementResult PlaceOrders(Order[] orders);
    }
}
