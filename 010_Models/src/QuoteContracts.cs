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
    /// One strike of an option quote's chain.
    /// </summary>
    public class OptionChainItem
    {
        public OptionChainItem(double strike)
        {
            this.Strike = strike;
        }

        public double Strike
        {
            get;
            private set;
        }
    }
}
