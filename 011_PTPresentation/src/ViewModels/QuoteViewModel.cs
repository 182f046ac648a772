using System;
using System.ComponentModel;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// One quote on screen: the request, the latest quote the program built for it, and the user's
    /// order settings. Changing the amount replaces the request with one for the new amount.
    /// </summary>
    public class QuoteViewModel : IQuoteViewModel, INotifyPropertyChanged
    {
        private IQuoteRequest quoteRequest;

        private IQuote quote;

        private OrderMode orderMode;

        private bool isCustomer;

        private bool isChartMenuVisible;

        public QuoteViewModel(IQuoteRequest quoteRequest)
        {
            this.quoteRequest = quoteRequest;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public event EventHandler<OrderArgs> Action_Performed;

        public event EventHandler<ActivationArgs> Action_Activation;

        public IQuoteRequest QuoteRequest
        {
            get { return this.quoteRequest; }
        }

        public IQuote Quote
        {
            get { return this.quote; }
            set
            {
                if (this.quote != value)
                {
                    this.quote = value;
                    this.OnPropertyChanged("Quote");
                }
            }
        }

        public ulong Amount
        {
            get { return this.quoteRequest.Amount; }
            set
            {
                IQuoteRequest request = this.quoteRequest.SetAmount(value);
                if (request != this.quoteRequest)
                {
                    this.quoteRequest = request;
                    this.OnPropertyChanged("QuoteRequest");
                    this.OnPropertyChanged("Amount");
                }
            }
        }

        public OrderMode OrderMode
        {
            get { return this.orderMode; }
            set
            {
                this.orderMode = value;
                this.OnPropertyChanged("OrderMode");
            }
        }

        public bool IsCustomer
        {
            get { return this.isCustomer; }
            set
            {
                this.isCustomer = value;
                this.OnPropertyChanged("IsCustomer");
            }
        }

        public bool IsChartMenuVisible
        {
            get { return this.isChartMenuVisible; }
            set
            {
                this.isChartMenuVisible = value;
                this.OnPropertyChanged("IsChartMenuVisible");
            }
        }

        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }

    /// <summary>
    /// An option quote on screen, showing VisibleRows strikes from RowOffset rows around the
    /// at-the-money strike.
    /// </summary>
    public class OptionQuoteViewModel : QuoteViewModel
    {
        public OptionQuoteViewModel(IQuoteRequest quoteRequest)
            : base(quoteRequest)
        {
        }

        public int RowOffset { get; set; }

        public uint VisibleRows { get; set; }
    }
}
