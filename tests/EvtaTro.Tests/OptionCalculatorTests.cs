using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.OptionCalculator.UI.DevEx;
using FxBPrices;
using FxBPricesInterfaces;
using Xunit;

namespace EvtaTro.Tests
{
    public class OptionCalculatorTests
    {
        [Fact]
        public void PriceAndGreeksOfTheInputsMatchTheOptionQuoteOfTheSameInputs()
        {
            var service = new TestTraderService();
            var calculator = new OptionCalculatorViewModel(service);
            calculator.SelectSymbol("EURUSD");
            Assert.Equal(0.1, calculator.Volatility, 9);
            calculator.Type = Types.Put;
            calculator.Strike = 1.12;
            calculator.Spot = 1.105;
            calculator.Volatility = 0.12;
            calculator.Domestic = 0.05;
            calculator.Foreign = 0.03;
            calculator.Quantity = 3;
            calculator.Calculate();

            ICompanyPrices prices = service.GetCurrentPrice("EURUSD");
            var quote = new COptionQuote(ref prices, TestTraderService.Trade)
            {
                OptionType = fxbOptionType.Put,
                StrikePrice = 1.12,
                ExpirationDate = TestTraderService.Expiry,
                OverrideUnderlyingValue = 1.105,
                OverrideVolatility = 0.12,
                OverrideDomesticInterest = 0.05,
                OverrideForeignInterest = 0.03
            };
            IOptionQuote q = quote;
            Assert.Equal(q.PriceDataUnrounded(PriceValueTypes.Mid), calculator.Premium, 12);
            Assert.Equal(calculator.Premium * 300000, calculator.Amount, 6);
            Assert.Equal(q.GreekData(GreekValueTypes.Delta), calculator.Delta, 12);
            Assert.True(calculator.Delta < 0 && calculator.Premium > 0.02);
        }
    }
}
