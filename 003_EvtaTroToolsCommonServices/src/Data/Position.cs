using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.Data
{
    /// <summary>
    /// A position with its risk: greeks, premium, intrinsic value and P&amp;L for the whole quantity.
    /// A total is a Position holding the sums, its Symbol set only when all its positions share one.
    /// </summary>
    public class Position
    {
        public string Symbol { get; set; }

        public DateTime? Expiry { get; set; }

        public BuySell? BuySell { get; set; }

        public Types? Type { get; set; }

        public double? Strike { get; set; }

        public double? Quantity { get; set; }

        public double? Filled { get; set; }

        public double? Offset { get; set; }

        public double Delta { get; set; }

        public double Gamma { get; set; }

        public double Theta { get; set; }

        public double Vega { get; set; }

        public double Premium { get; set; }

        public double Intrinsic { get; set; }

        public double PL { get; set; }

        public bool HasErrors { get; set; }

        public Position Clone()
        {
            return (Position)MemberwiseClone();
        }
    }
}
