using System;
using System.Collections.Generic;
using Models;
using Xunit;

namespace EvtaTro.Tests
{
    public class QuoteFactoryTests
    {
        private static readonly FX EurUsd = new FX("EURUSD", "EUR/USD", "Euro / US Dollar", 5, 0.0001);

        private static PriceTick Tick(double price)
        {
            return new PriceTick(price, new PriceTick());
        }

        private static OptionChainItem Strike(double strike)
        {
            return new OptionChainItem(strike, null, null, 4, true, false);
        }

        [Fact]
        public void CashRequestsGiveQuotesOfTheirInstrumentKind()
        {
            var requests = QuoteRequestFactory.ToBuilder(100000);
            var oil = new CFD("OIL", "OIL", "Crude oil", 2, 0.01);

            var fxQuote = QuoteFactory.ToBuilder(Tick(1.1), Tick(1.2)).Build(requests.Build((Instrument)EurUsd));
            var cfdQuote = QuoteFactory.ToBuilder(Tick(70.1), Tick(70.3)).Build(requests.Build((Instrument)oil));

            var fx = Assert.IsType<Quote<FX>>(fxQuote);
            Assert.Same(EurUsd, fx.Instrument);
            Assert.Equal(100000UL, fx.Request.Amount);
            Assert.Equal(1.1, ((IPricePair)fx).Bid.Price);
            Assert.Equal(1.2, ((IPricePair)fx).Offer.Price);
            Assert.Same(oil, Assert.IsType<Quote<CFD>>(cfdQuote).Instrument);
        }

        [Fact]
        public void AnOptionQuoteFindsTheAtTheMoneyStrike()
        {
            var option = OptionBuilder.ToBuilder("3M", "15 Mar", new DateTime(2030, 3, 15)).Build(EurUsd);
            var request = QuoteRequestFactory.ToBuilder(10).Build((Instrument)option);
            var chain = new List<OptionChainItem> { Strike(1.0), Strike(1.1), Strike(1.2), Strike(1.3) };
            var expiry = new DateTime(2030, 3, 15);

            var quote = QuoteFactory.ToBuilder(Tick(1.14), Tick(1.16)).OptionChain(chain).ExpiryTimeBuilder(expiry, "3M").Build(request);

            var optionQuote = Assert.IsType<OptionQuote<FX>>(quote);
            Assert.Equal(1, optionQuote.AtTheMoneyIndex);
            Assert.Equal("3M", optionQuote.Tenor);
            Assert.Equal(expiry, optionQuote.ExpiryTime);
            Assert.Equal(InstrumentType.FXOption, optionQuote.Instrument.InstrumentType);
        }

        [Fact]
        public void OnlyAPositiveBidOrAskIsValid()
        {
            Assert.True(BaseQuote.IsBidAskValid(0.0125));
            Assert.False(BaseQuote.IsBidAskValid(0));
            Assert.False(BaseQuote.IsBidAskValid(-1));
        }
    }
}
