using System;
using BridgeTraderInterfaces;
using Models;
using Xunit;

namespace EvtaTro.Tests
{
    public class OrderFactoryTests
    {
        private class CashClick : IPTOrder
        {
            public Side Side { get; set; }

            public Instrument Instrument { get; set; }

            public BridgeTraderOrderType OrderType { get; set; }

            public double Price { get; set; }

            public bool ForceShowTicket { get; set; }

            public string Account { get; set; }
        }

        private class OptionClick : CashClick, IDerivativeOrder
        {
            public BridgeTraderOptionType OptionSide { get; set; }

            public double Strike { get; set; }
        }

        [Fact]
        public void AnOrderRebuiltForTheAccountKeepsWhatWasClickedAndIsAnOptionOrderOnlyForOptions()
        {
            var eurUsd = new FX("EURUSD", "EUR/USD", "Euro / US Dollar", 5, 0.0001);
            var option = OptionBuilder.ToBuilder("1M", "15 Mar", new DateTime(2030, 3, 15)).Build(eurUsd);
            var click = new OptionClick { Side = Side.OpenSell, Instrument = option, OrderType = BridgeTraderOrderType.Indicative, Price = 0.0123, Account = "1001", OptionSide = BridgeTraderOptionType.Put, Strike = 1.105 };

            var order = OrderFactory.ToBuilder(click).Account("1002").Build();

            var derivative = Assert.IsAssignableFrom<IDerivativeOrder>(order);
            Assert.Equal("1002", order.Account);
            Assert.Equal(Side.OpenSell, order.Side);
            Assert.Equal(BridgeTraderOrderType.Indicative, order.OrderType);
            Assert.Equal(0.0123, order.Price);
            Assert.Equal(BridgeTraderOptionType.Put, derivative.OptionSide);
            Assert.Equal(1.105, derivative.Strike);
            Assert.Equal("1M", ((IOption)order.Instrument).TenorValue);

            var spot = OrderFactory.ToBuilder(new CashClick { Side = Side.Buy, Instrument = eurUsd, Account = "1001" }).Build();
            Assert.False(spot is IDerivativeOrder);
            Assert.Equal("1001", spot.Account);
        }

        [Fact]
        public void OnlyTheServersSuccessCodeConfirmsAnOrder()
        {
            Assert.Equal(ResponseCode.Success, ResponseReason.Success.ToResponseCode());
            Assert.Equal(ResponseCode.Failure, ResponseReason.OrderFailed.ToResponseCode());
            Assert.Equal(ResponseCode.Failure, ResponseReason.OrderConfigBadValue.ToResponseCode());
            Assert.Equal(ResponseCode.Failure, ((ResponseReason)85).ToResponseCode());
        }
    }
}
