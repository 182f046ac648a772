/*
 * Quote requests that pair an instrument with an unsigned amount, both fixed once constructed. The
 * generic subclass exposes the instrument under its concrete type. SetAmount returns a request
 * with the new amount instead of changing this one.
 */
namespace Models
{
    public abstract class BaseQuoteRequest : IQuoteRequest
    {
        public Instrument Instrument
        {
            get;
            private set;
        }

        public ulong Amount
        {
            get;
            private set;
        }

        public BaseQuoteRequest(Instrument Instrument, ulong Amount)
        {
            this.Instrument = Instrument;
            this.Amount = Amount;
        }
        public abstract IQuoteRequest SetAmount(ulong newAmount);
    }
    public class QuoteRequest<I> : BaseQuoteRequest
        where I : Instrument
    {
        public I Instrument 
        {
            get
            {
                return (I) base.Instrument;
            }
        }

        public QuoteRequest(I instrument, ulong amount)
            : base(instrument, amount)
        {

        }


        /// <summary>
        /// Returns this same instance when the amount is unchanged: 100 to 100 gives this request,
        /// while 100 to 200 gives a new one. A reference comparison with the original therefore
        /// shows whether anything changed.
        /// </summary>
        public override IQuoteRequest SetAmount(ulong newAmount)
        {
            if (newAmount != this.Amount)
            {
                return new QuoteRequest<I>(this.Instrument, newAmount);
            }
            return this;

        }

    }

    
}
