namespace EvtaTro.Tools.RiskManager.View.Data
{
    public enum PositionsTableColumns
    {
        Symbol,
        Tenor,
        BS,
        Type,
        Strike,
        Quantity,
        Filled,
        Offset,
        Delta,
        Gamma,
        Theta,
        Vega,
        Premium,
        Intrinsic,
        PL
    }
}
