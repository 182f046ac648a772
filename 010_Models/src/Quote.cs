/*
 * Typed quote classes over BaseQuote. Quote<I> casts the base request and instrument back to the
 * concrete instrument type. OptionQuote also stores an option chain, a tenor and an expiry time,
 * and works out an at-the-money index once from the bid and offer mid. Setting ExpiryTime or
 * DaysToExpiry raises a property-change notification through the base.
 */
using System;
using System.Collections.Generic;

namespace Models
{
    public class Quote<I> : BaseQuote
        where I : Instrument
    {

        public Quote(QuoteRequest<I> request, PriceTick bid, PriceTick offer)
            : base(request, bid, offer)
        { 
        }

        public QuoteRequest<I> Request
        {
            get
            {
                return (QuoteRequest<I>)base.Request;
            }
        }


        /// <summary>
        /// get the underlying instrument
        /// </summary>
        public I Instrument
        {
            get
            {
                return (I)base.Instrument;
            }
        }
    }

    public class OptionQuote<U> : Quote<Option<U>>, IPTOptionQuote
        where U : Underlying
    {

        public string Tenor
        {
            get;
            private set;
        }

        public int AtTheMoneyIndex
        {
            get;
            private set;
        }

        public IList<OptionChainItem> OptionChain
        {
            get;
            private set; 
        }
        public OptionQuote(QuoteRequest<Option<U>> request, PriceTick bid, PriceTick offer, IList<OptionChainItem> optionChain, DateTime stime, string tenor)
            : base(request, bid, offer)
        {
            this.OptionChain = optionChain;
            this.ExpiryTime = stime;
            this.Tenor = tenor;

            var mid = 0.0;

            // The mid is the plain average of the bid and offer prices; bid 1.10 and offer 1.20
            // give 1.15.
            mid = ((bid.Price + offer.Price)/2.0);

            int pos = 0;

            if (optionChain != null)
            {
                // Scans from the second-to-last strike downward and keeps the first index whose
                // strike is at or below the mid. With strikes 1.0, 1.1, 1.2 and 1.3 and a mid of
                // 1.15, it stops at index 1. The last entry is never chosen. A null chain, a chain
                // shorter than two items or no qualifying strike leaves the index at 0.
                for (int i = optionChain.Count - 2; i >= 0; i--)
                {
                    var chitem = optionChain[i];
                    var next = optionChain[i + 1];

                    if (chitem.Strike <= mid)
                    {
                        pos = i;
                        break;
                    }
                }
            }
            this.AtTheMoneyIndex = pos;
        }

        /// <summary>
        /// Holds DateTime.MinValue until the constructor assigns the given expiry.
        /// </summary>
        private System.DateTime expiryTime = System.DateTime.MinValue;

        public DateTime ExpiryTime
        {
            get
            {
                return this.expiryTime;
            }
            set
            {
                this.expiryTime = value;
                base.OnPropertyChanged("ExpiryTime");
            }
        }

        /// <summary>
        /// Starts empty and changes only through the public setter, which notifies on every set,
        /// even when the value is unchanged.
        /// </summary>
        private string daysToExpiry = string.Empty;

        public string DaysToExpiry
        {
            get
            {
                return this.daysToExpiry;
            }
            set
            {
                this.daysToExpiry = value;
                base.OnPropertyChanged("DaysToExpiry");
            }
        }
    }




}
