/*
 * Six numeric values with public getters and setters and no logic; each starts at 0 until it is
 * set.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel;

public class StrategyOptimizerViewModelState
{
    public double Last { get; set; }

    public double StrikeIncrement { get; set; }

    public double AtTheMoneyStrike { get; set; }

    public double Domestic { get; set; }

    public double Foreign { get; set; }

    public double Factor { get; set; }
}
