using System.ComponentModel;

namespace Models
{
    /// <summary>
    /// Quote with its request and its bid and offer ticks.
    /// </summary>
    public abstract class BaseQuote : IQuote, IPricePair, INotifyPropertyChanged
    {
        protected BaseQuote(IQuoteRequest request, PriceTick bid, PriceTick offer)
        {
            this.Request = request;
            this.Bid = bid;
            this.Offer = offer;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public IQuoteRequest Request
        {
            get;
            private set;
        }

        public Instrument Instrument
        {
            get { return this.Request.Instrument; }
        }

        public PriceTick Bid
        {
            get;
            private set;
        }

        public PriceTick Offer
        {
            get;
            private set;
        }

        /// <summary>
        /// A missing bid or offer arrives as -1 and a side nobody quotes as 0; only a positive
        /// price can be dealt on.
        /// </summary>
        public static bool IsBidAskValid(double price)
        {
            return price > 0.0;
        }

        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
