using System;

namespace Models
{
    /// <summary>
    /// Whether the server took an order.
    /// </summary>
    public enum ResponseCode
    {
        Success,
        Failure
    }

    /// <summary>
    /// The server's result code for an order (its IOrderResult.SuccessCode). The values are the
    /// server's numbers, as the program's PTOrder.PTActivitySuccessEnum holds them; codes without a
    /// name here stand as their number.
    /// </summary>
    public enum ResponseReason
    {
        OrderFailed = 0,
        Success = 1,
        OrderConfigBadValue = 3
    }

    public static class ResponseReasonExtensions
    {
        /// <summary>
        /// Only the success code means the order was taken.
        /// </summary>
        public static ResponseCode ToResponseCode(this ResponseReason reason)
        {
            return reason == ResponseReason.Success ? ResponseCode.Success : ResponseCode.Failure;
        }
    }

    /// <summary>
    /// State of a confirmed order.
    /// </summary>
    public enum OrderStatus
    {
        Filled
    }

    /// <summary>
    /// The server's answer to an order placed from a quote: the order, its number, the result, and
    /// the price and time it was settled at.
    /// </summary>
    public class OrderConfirmation
    {
        public OrderConfirmation(IPTOrder order, string orderId, ResponseCode code, ResponseReason reason, OrderStatus status, double price, DateTime time)
        {
            this.Order = order;
            this.OrderId = orderId;
            this.Code = code;
            this.Reason = reason;
            this.Status = status;
            this.Price = price;
            this.Time = time;
        }

        public IPTOrder Order { get; private set; }

        public string OrderId { get; private set; }

        public ResponseCode Code { get; private set; }

        public ResponseReason Reason { get; private set; }

        public OrderStatus Status { get; private set; }

        public double Price { get; private set; }

        public DateTime Time { get; private set; }
    }
}
