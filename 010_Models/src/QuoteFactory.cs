/*
 * Builds quotes from a request and a bid and offer price using an instrument visitor. ToBuilder
 * captures the prices, and the optional chain and expiry settings are stored on the same builder.
 * Build stores the request, then passes the builder to the instrument's accept method so a visit
 * overload can create the quote. FX and CFD visits create a plain Quote. Option visits create an
 * OptionQuote that also receives the stored chain, expiry time and tenor.
 */
using System;
using System.Collections.Generic;

namespace Models
{
    public class QuoteFactory
    {

        public interface Builder
        {
            IQuote Build(IQuoteRequest request);

            Quote<I> Build<I>(QuoteRequest<I> request)
                where I : Instrument;

            /// <summary>
            /// The chain and expiry setters return the builder so they can be chained before Build;
            /// only the option visit reads them.
            /// </summary>
            QuoteFactory.Builder OptionChain(IList<OptionChainItem> value);

            QuoteFactory.Builder ExpiryTimeBuilder(DateTime value, string tenor);
        }

        private class MyBuilder : InstrumentVisitor<IQuote>, Builder
        {
            /// <summary>
            /// Each Build call sets this before dispatch and the visit methods read it, so a later
            /// Build replaces the request used by the next visit.
            /// </summary>
            private IQuoteRequest request = null;

            private readonly PriceTick bid;

            private readonly PriceTick offer;

            private IList<OptionChainItem> chain = null;            

            /// <summary>
            /// These keep the default DateTime and a null tenor if ExpiryTimeBuilder is never
            /// called before an option quote is built.
            /// </summary>
            private DateTime ExpiryTime;
            private string Tenor;

            public MyBuilder(PriceTick bid, PriceTick offer)
            {
                this.bid = bid;
                this.offer = offer;
            }


            public Builder OptionChain(IList<OptionChainItem> value)
            {
                this.chain = value;

                return this;
            }


            public Builder ExpiryTimeBuilder(DateTime value, string tenor)
            {
                this.ExpiryTime = value;
                this.Tenor = tenor;

                return this;
            }


            public IQuote visit(FX visitee)
            {
                // The stored request is cast to the FX-typed request; a request of another generic
                // type would throw InvalidCastException.
                return (IQuote)new Quote<FX>((QuoteRequest<FX>)this.request, this.bid, this.offer);
            }

            public IQuote visit(CFD visitee)
            {
                return (IQuote)new Quote<CFD>((QuoteRequest<CFD>)this.request, this.bid, this.offer);
            }

            public IQuote visit<U>(Option<U> visitee)
                where U : Underlying
            {
                // The option quote receives whatever chain, expiry and tenor were set on this
                // builder, or null and default values if they were not set.
                return (IQuote)new OptionQuote<U>((QuoteRequest<Option<U>>)this.request, this.bid, this.offer, this.chain, this.ExpiryTime, this.Tenor);
            }

            public IQuote Build(IQuoteRequest request)
            {
                this.request = request;
                return request.Instrument.accept<IQuote>((InstrumentVisitor<IQuote>)this);
            }

            public Quote<I> Build<I>(QuoteRequest<I> request)
                where I : Instrument
            {
                this.request = (IQuoteRequest)request;
                return (Quote<I>)request.Instrument.accept<IQuote>((InstrumentVisitor<IQuote>)this);
            }
        }

        public static QuoteFactory.Builder ToBuilder(PriceTick bid, PriceTick offer)
        {
            return (QuoteFactory.Builder)new QuoteFactory.MyBuilder(bid, offer);
        }
    }
}
