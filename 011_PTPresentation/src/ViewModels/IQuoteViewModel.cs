using PTPresentation.Models;
using System;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// View model contract for one quote on screen.
    /// </summary>
    public interface IQuoteViewModel
    {
        /// <summary>Gets the quote request that quote is based on.</summary>
        IQuoteRequest QuoteRequest { get; }
        /// <summary>Gets a quote associated with this view model</summary>
        IQuote Quote { get; }
        /// <summary>Gets or sets the amount for the quote request</summary>
        ulong Amount { get; set; }
        /// <summary>Gets or sets the user's order mode</summary>
        OrderMode OrderMode { get; set; }
        /// <summary>
        /// Customer flag and chart menu visibility, both settable by the view.
        /// </summary>
        bool IsCustomer { get; set; }
        bool IsChartMenuVisible { get; set; }
        
        /// <summary>
        /// Raised when the user performs an order action on this quote.
        /// </summary>
        event EventHandler<OrderArgs> Action_Performed;
        /// <summary>
        /// Raised when this quote view is activated or deactivated.
        /// </summary>
        event EventHandler<ActivationArgs> Action_Activation;
    }
}
