using System;
using BridgeTraderInterfaces;
using Models;
using Xunit;

namespace EvtaTro.Tests
{
    public class PositionCodeTests
    {
        /// <summary>A string table that answers each key with the key in brackets.</summary>
        private class KeyStrings : IStrings
        {
            public string GetValue(string key)
            {
                return "[" + key + "]";
            }
        }

        public PositionCodeTests()
        {
            MainReferences.Strings = new KeyStrings();
        }

        [Fact]
        public void ACodeGivesItsOrderTypeAndTimeInForceAndTheirLabel()
        {
            BridgeTraderOrderType orderType;
            BridgeTraderTimeInForce timeInForce;

            PTPosition.GetOrderTypeAndTimeInForceFromString("stpeod ", out orderType, out timeInForce);

            Assert.Equal(BridgeTraderOrderType.STOP, orderType);
            Assert.Equal(BridgeTraderTimeInForce.END_OF_DAY, timeInForce);
            Assert.Equal("[lbl.order.stop.end.of.day]", PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText(orderType, timeInForce));
            Assert.Equal("[lbl.order.limit.good.until.week]", PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText("LMTGTW"));
            Assert.Equal("[lbl.order.excercise.market]", PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText("EXRMKT"));
            Assert.Equal("[lbl.order.barrierhit]", PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText("barrier"));
        }

        [Fact]
        public void AnUnknownCodeIsRefusedByTheParserAndHasNoPositionLabel()
        {
            BridgeTraderOrderType orderType;
            BridgeTraderTimeInForce timeInForce;

            Assert.Throws<Exception>(() => PTPosition.GetOrderTypeAndTimeInForceFromString("XYZ", out orderType, out timeInForce));
            Assert.Throws<Exception>(() => PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText("MARGIN"));
            Assert.Equal(string.Empty, PTPosition.GetPositionTypeLocalizedDisplayText("XYZ"));
            Assert.Equal("[lbl.order.margin]", PTPosition.GetPositionTypeLocalizedDisplayText("margin"));
        }
    }
}
