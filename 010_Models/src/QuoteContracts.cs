using FxBPricesInterfaces;

namespace Models
{
    /// <summary>
    /// A request for a quote: the instrument and the amount.
    /// </summary>
    public interface IQuoteRequest
    {
        Instrument Instrument { get; }

        ulong Amount { get; }

        IQuoteRequest SetAmount(ulong newAmount);
    }

    /// <summary>
    /// A quote built for a request.
    /// </summary>
    public interface IQuote
    {
        IQuoteRequest Request { get; }
    }

    /// <summary>
    /// The bid and offer ticks of a quote.
    /// </summary>
    public interface IPricePair
    {
        PriceTick Bid { get; }

        PriceTick Offer { get; }
    }

    /// <summary>
    /// A bid and an offer.
    /// </summary>
    public class PricePair : IPricePair
    {
        public PricePair(PriceTick bid, PriceTick offer)
        {
            this.Bid = bid;
            this.Offer = offer;
        }

        public PriceTick Bid { get; private set; }

        public PriceTick Offer { get; private set; }
    }

    /// <summary>
    /// An option quote; the days to expiry are refreshed while it is shown.
    /// </summary>
    public interface IPTOptionQuote
    {
        string DaysToExpiry { get; set; }
    }

    /// <summary>
    /// One price. The previous tick of the same side is handed in with each new price.
    /// </summary>
    public class PriceTick
    {
        public PriceTick()
        {
        }

        public PriceTick(double price, PriceTick previous)
        {
            this.Price = price;
        }

        public double Price
        {
            get;
            private set;
        }
    }

    /// <summary>
    /// One strike of an option quote's chain: the call and put quoted at it, the decimals to show
    /// and whether the row is in view.
    /// </summary>
    public class OptionChainItem
    {
        public OptionChainItem(double strike, IOptionQuote callQuote, IOptionQuote putQuote, int decimalPlaces, bool visible, bool priceInVol)
        {
            this.Strike = strike;
            this.CallQuote = callQuote;
            this.PutQuote = putQuote;
            this.DecimalPlaces = decimalPlaces;
            this.Visible = visible;
            this.PriceInVol = priceInVol;
        }

        public double Strike { get; private set; }

        public IOptionQuote CallQuote { get; private set; }

        public IOptionQuote PutQuote { get; private set; }

        public int DecimalPlaces { get; private set; }

        public bool Visible { get; private set; }

        /// <summary>
        /// True when the quotes are shown as volatilities rather than prices.
        /// </summary>
        public bool PriceInVol { get; private set; }
    }
}
