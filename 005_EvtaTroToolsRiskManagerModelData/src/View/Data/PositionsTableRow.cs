using System;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    /// <summary>
    /// A row of the positions grid over its position; Symbol is the index of the symbol in the
    /// grid's symbol list, null for a total of several symbols.
    /// </summary>
    public class PositionsTableRow
    {
        public PositionsTableRow(Position position, int? symbol, int priceDecimals)
        {
            Position = position;
            Symbol = symbol;
            SymbolPriceDecimalPlaces = SymbolStrikeDecimalPlaces = priceDecimals;
        }

        public Position Position { get; }

        public int? Symbol { get; set; }

        public DateTime? Expiry { get => Position.Expiry; set => Position.Expiry = value; }

        public BuySell? BS { get => Position.BuySell; set => Position.BuySell = value; }

        public Types? Type { get => Position.Type; set => Position.Type = value; }

        public double? Strike { get => Position.Strike; set => Position.Strike = value; }

        public double? Quantity { get => Position.Quantity; set => Position.Quantity = value; }

        public double? Filled => Position.Filled;

        public double? Offset => Position.Offset;

        public double? Delta => Position.Delta;

        public double? Gamma => Position.Gamma;

        public double? Theta => Position.Theta;

        public double? Vega => Position.Vega;

        public double? Premium => Position.Premium;

        public double? Intrinsic => Position.Intrinsic;

        public double? PL => Position.PL;

        public bool HasErrors => Position.HasErrors;

        public int SymbolStrikeDecimalPlaces { get; set; }

        public int SymbolPriceDecimalPlaces { get; set; }

        public string GetOffsetString()
        {
            return Offset.HasValue ? FormatHelper.FormatDouble(Offset.Value, SymbolPriceDecimalPlaces) : string.Empty;
        }

        public string GetFilledString()
        {
            return Filled.HasValue ? FormatHelper.FormatDouble(Filled.Value, SymbolPriceDecimalPlaces) : string.Empty;
        }
    }
}
