namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
    /// <summary>
    /// The account's positions, the what-if positions the user adds, and both together.
    /// </summary>
    public enum PositionType
    {
        Actual,
        Simulated,
        Combined
    }
}
