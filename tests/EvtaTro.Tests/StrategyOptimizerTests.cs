using EvtaTro.Tools.StrategyOptimizer.View.Data;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;
using Xunit;

namespace EvtaTro.Tests
{
    public class StrategyOptimizerTests
    {
        [Fact]
        public void AnalysisTableMarksTheTargetPriceRowAndValuesTheLegsAtExpiry()
        {
            var model = new StrategyOptimizerViewModel(new TestTraderService(), new TestLanguageService());
            model.SelectSymbol("EURUSD");
            model.Strategy = Strategy.LongCallSpread;
            model.State.Last = 1.1112;
            model.Calculate();

            var table = model.Table;
            Assert.Equal(1.1, model.State.AtTheMoneyStrike, 10);
            Assert.Equal(21, table.Rows.Count);
            Assert.Equal(1.11, (double)table.Rows[table.TargetPriceRow]["Underlying"], 10);
            // At expiry the 1.100/1.105 call spread pays between nothing and 0.005 a unit.
            double bottom = (double)table.Rows[0]["Value9"], top = (double)table.Rows[20]["Value9"];
            Assert.Equal(0.005 * model.State.Factor, top - bottom, 6);
            Assert.Equal(bottom, (double)table.Rows[10]["Value9"], 6);
            Assert.Equal(top, (double)table.Rows[11]["Value9"], 6);
        }
    }
}
