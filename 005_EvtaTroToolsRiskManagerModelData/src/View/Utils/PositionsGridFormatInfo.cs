using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Utils
{
    /// <summary>
    /// Column formats of the positions grid: amounts in whole units, money with cents; strike,
    /// filled and offset are shown with the symbol's decimals.
    /// </summary>
    public static class PositionsGridFormatInfo
    {
        public static DoubleFormat StrikeFormat = DoubleFormat.Default;
        public static DoubleFormat QuantityFormat = DoubleFormat.NO_DECIMAL;
        public static DoubleFormat FilledFormat = DoubleFormat.Default;
        public static DoubleFormat OffsetFormat = DoubleFormat.Default;
        public static DoubleFormat DeltaFormat = DoubleFormat.NO_DECIMAL;
        public static DoubleFormat GammaFormat = DoubleFormat.NO_DECIMAL;
        public static DoubleFormat ThetaFormat = DoubleFormat.NO_DECIMAL;
        public static DoubleFormat VegaFormat = DoubleFormat.NO_DECIMAL;
        public static DoubleFormat PremiumFormat = DoubleFormat.TWO_DECIMAL;
        public static DoubleFormat IntrinsicFormat = DoubleFormat.TWO_DECIMAL;
        public static DoubleFormat PLFormat = DoubleFormat.TWO_DECIMAL;
    }
}
