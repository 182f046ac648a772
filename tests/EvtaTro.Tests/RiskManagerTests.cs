using System.Linq;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.View.ViewModel;
using FxBPrices;
using FxBPricesInterfaces;
using Xunit;

namespace EvtaTro.Tests
{
    public class RiskManagerTests
    {
        [Fact]
        public void TotalsSumThePositionsGreeksSignedAsTheTraderSeesThem()
        {
            var service = new TestTraderService();
            var model = new RiskManagerViewModel(service, new TestLanguageService());
            model.LoadAccount("1001");
            model.AddSimulated();
            model.AddSimulated();
            var bought = model.SimulatedRows[0];
            bought.Expiry = TestTraderService.Expiry;
            bought.Strike = 1.1;
            bought.Quantity = 2;
            var sold = model.SimulatedRows[1];
            sold.Expiry = TestTraderService.Expiry;
            sold.Type = Types.Put;
            sold.BS = BuySell.Sell;
            sold.Strike = 1.12;
            model.Recalculate();

            ICompanyPrices prices = service.GetCurrentPrice("EURUSD");
            IOptionQuote quote = new COptionQuote(ref prices, TestTraderService.Trade) { OptionType = fxbOptionType.Call_, StrikePrice = 1.1, ExpirationDate = TestTraderService.Expiry };
            Assert.Equal(quote.GreekDataRaw(GreekValueTypes.Delta, PriceValueTypes.Ask) * 200000, bought.Delta.Value, 6);
            Assert.True(sold.Delta > 0 && sold.Gamma < 0 && sold.Vega < 0 && sold.Theta > 0 && bought.Theta < 0);

            var rows = model.SimulatedRows;
            foreach (var total in new[] { model.SimulatedView.SimulatedTotal, model.SimulatedView.CombinedTotal })
            {
                Assert.Equal(rows.Sum(r => r.Delta.Value), total.Delta.Value, 6);
                Assert.Equal(rows.Sum(r => r.Gamma.Value), total.Gamma.Value, 6);
                Assert.Equal(rows.Sum(r => r.Theta.Value), total.Theta.Value, 6);
                Assert.Equal(rows.Sum(r => r.Vega.Value), total.Vega.Value, 6);
                Assert.Equal(0, total.Symbol);
            }
            Assert.Equal(0, model.ActualView.ActualTotal.Delta);
        }
    }
}
