using BridgeTraderInterfaces;

namespace Models
{
    /// <summary>
    /// Builds an order from another one, for an account of the builder's choosing. An option
    /// order gives an option order (IDerivativeOrder) with the same side and strike.
    /// </summary>
    public class OrderFactory
    {
        public interface Builder
        {
            OrderFactory.Builder Account(string account);

            IPTOrder Build();
        }

        private class OrderBuilder : Builder
        {
            private readonly IPTOrder order;

            private string account;

            public OrderBuilder(IPTOrder order)
            {
                this.order = order;
                this.account = order.Account;
            }

            public Builder Account(string account)
            {
                this.account = account;
                return this;
            }

            public IPTOrder Build()
            {
                IDerivativeOrder derivative = this.order as IDerivativeOrder;
                return derivative == null ? new Order(this.order, this.account) : new DerivativeOrder(derivative, this.account);
            }
        }

        private class Order : IPTOrder
        {
            public Order(IPTOrder order, string account)
            {
                this.Side = order.Side;
                this.Instrument = order.Instrument;
                this.OrderType = order.OrderType;
                this.Price = order.Price;
                this.ForceShowTicket = order.ForceShowTicket;
                this.Account = account;
            }

            public Side Side { get; private set; }

            public Instrument Instrument { get; private set; }

            public BridgeTraderOrderType OrderType { get; private set; }

            public double Price { get; private set; }

            public bool ForceShowTicket { get; private set; }

            public string Account { get; private set; }
        }

        private class DerivativeOrder : Order, IDerivativeOrder
        {
            public DerivativeOrder(IDerivativeOrder order, string account)
                : base(order, account)
            {
                this.OptionSide = order.OptionSide;
                this.Strike = order.Strike;
            }

            public BridgeTraderOptionType OptionSide { get; private set; }

            public double Strike { get; private set; }
        }

        public static OrderFactory.Builder ToBuilder(IPTOrder order)
        {
            return new OrderBuilder(order);
        }
    }
}
