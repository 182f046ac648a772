using System.Collections.Generic;
using Models;
using PTPresentation.ViewModels;
using Xunit;

namespace EvtaTro.Tests
{
    public class QuoteViewModelTests
    {
        [Fact]
        public void ANewAmountReplacesTheRequestThatQuotesAreBuiltFor()
        {
            var eurUsd = new FX("EURUSD", "EUR/USD", "Euro / US Dollar", 5, 0.0001);
            var first = QuoteRequestFactory.ToBuilder(1000).Build(eurUsd);
            var viewModel = new QuoteViewModel(first);
            var changes = new List<string>();
            viewModel.PropertyChanged += (sender, e) => changes.Add(e.PropertyName);

            viewModel.Amount = 1000;
            Assert.Same(first, viewModel.QuoteRequest);
            Assert.Empty(changes);

            viewModel.Amount = 250000;
            Assert.Equal(250000UL, viewModel.QuoteRequest.Amount);
            Assert.Same(eurUsd, viewModel.QuoteRequest.Instrument);
            Assert.Contains("QuoteRequest", changes);
            var quote = QuoteFactory.ToBuilder(new PriceTick(1.1, new PriceTick()), new PriceTick(1.2, new PriceTick())).Build(viewModel.QuoteRequest);
            Assert.Equal(250000UL, quote.Request.Amount);
        }
    }
}
