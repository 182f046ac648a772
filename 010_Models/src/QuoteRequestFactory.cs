/*
 * Creates typed quote requests for a fixed amount using an instrument visitor. ToBuilder stores
 * the amount, and Build passes the builder to the instrument's accept method. The matching visit
 * overload then wraps the instrument in a QuoteRequest of FX, CFD or option type. One builder can
 * serve many instruments because it holds only the amount.
 */
namespace Models
{
    public class QuoteRequestFactory
    {

        public interface Builder
        {
            IQuoteRequest Build(Instrument instrument);

            QuoteRequest<I> Build<I>(I instrument)
                where I : Instrument;
        }

        private class QuoteBuilder : InstrumentVisitor<IQuoteRequest>, Builder
        {
            private readonly ulong amount;

            public QuoteBuilder(ulong amount)
            {
                this.amount = amount;
            }

        

            public IQuoteRequest Build(Instrument instrument)
            {
               return instrument.accept<IQuoteRequest>(this);
            }

            public QuoteRequest<I> Build<I>(I instrument)
                where I : Instrument
            {


                // The visitor's result is cast to QuoteRequest<I>; this matches because each visit
                // wraps the visitee under its own type.
                return (QuoteRequest<I>)instrument.accept<IQuoteRequest>(this);
            }

            public IQuoteRequest visit(FX visitee)
            {
                return new QuoteRequest<FX>(visitee, amount);
            }
            public IQuoteRequest visit(CFD visitee)
            {
                return new QuoteRequest<CFD>(visitee, amount);
            }
            public IQuoteRequest visit<U>(Option<U> visitee) where U : Underlying
            {
                return new QuoteRequest<Option<U>>(visitee, amount);
            }
        }


        public static QuoteRequestFactory.Builder ToBuilder(ulong amount)
        {
            return new QuoteBuilder(amount);
        }
    }
}
