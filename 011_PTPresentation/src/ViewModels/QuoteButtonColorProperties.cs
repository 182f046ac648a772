namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colour keys for the quote button. Most of them come in Top and Bottom pairs, one value for
    /// each end of a gradient.
    /// </summary>
    public enum QuoteButtonColorProperties
    {
        /// <summary>
        /// Top colour of the quote button gradient; QuoteButtonBottomBackgroundColor is the bottom.
        /// </summary>
        QuoteButtonTopBackgroundColor,
        /// <summary>Background color (Dealing Strings) for the Quote Button</summary>
        QuoteButtonBottomBackgroundColor,
        /// <summary>
        /// Top colour of the bid and offer button gradient; the next value is the bottom.
        /// </summary>
        BidOfferButtonTopBackgroundColor,
        /// <summary>Background color (Dealing Strings) for the Bid and Offer Button</summary>
        BidOfferButtonBottomBackgroundColor,
        /// <summary>Background color (Dealing Strings) for the Quote Button when the price is increasing</summary>
        QuoteButtonFlashPriceUpColor,
        /// <summary>Background color (Dealing Strings) for the Quote Button when the price is decreasing</summary>
        QuoteButtonFlashPriceDownColor,
        /// <summary>Top Gradient color for the RFS Button </summary>
        QuoteButtonRfsTopBackgroundColor,
        /// <summary>Bottom Gradient color for the RFS Button </summary>
        QuoteButtonRfsBottomBackgroundColor,
        /// <summary>Foreground (Dealing Strings) color for the RFS Button </summary>
        QuoteButtonRfsTextColor,
        /// <summary>Character color Dealing Strings) for the pay side of the Quote Button</summary>
        QuoteButtonPayMainTextColor,
        /// <summary>Character (Dealing Strings) color for the receive part of the Quote Button</summary>
        QuoteButtonReceiveMainTextColor,
        /// <summary>Top Gradient color for the ShowTicket Button</summary>
        QuoteButtonShowTicketTopBackgroundColor,
        /// <summary>Bottom Gradient color for the ShowTicket Button</summary>
        QuoteButtonShowTicketBottomBackgroundColor,
        /// <summary>Top Gradient color for the pressed ShowTicket Button</summary>
        QuoteButtonDblClickTopBackgroundColor,
        /// <summary>Bottom Gradient color for the pressed ShowTicket Button</summary>
        QuoteButtonDblClickBottomBackgroundColor,
        /// <summary>Top Gradient color for the pressed Quote Button</summary>
        QuoteButtonClickTopBackgroundColor,
        /// <summary>Bottom Gradient color for the pressed Quote Button</summary>
        QuoteButtonClickBottomBackgroundColor,
        /// <summary>Top Gradient color for the mouseover Quote Button</summary>
        QuoteButtonHoverTopBackgroundColor,
        /// <summary>Bottom Gradient color for the mouseover Quote Button</summary>
        QuoteButtonHoverBottomBackgroundColor,
        // The names the program's style adapter uses for the same keys.
        BidAskBottomGradient = BidOfferButtonBottomBackgroundColor,
        BidAskTopGradient = BidOfferButtonTopBackgroundColor,
        BuyText = QuoteButtonPayMainTextColor,
        ClickBottomGradient = QuoteButtonClickBottomBackgroundColor,
        ClickTopGradient = QuoteButtonClickTopBackgroundColor,
        DoubleClickBottomGradient = QuoteButtonDblClickBottomBackgroundColor,
        DoubleClickTopGradient = QuoteButtonDblClickTopBackgroundColor,
        ForegroundDecrease = QuoteButtonFlashPriceDownColor,
        ForegroundIncrease = QuoteButtonFlashPriceUpColor,
        HoverBottomGradient = QuoteButtonHoverBottomBackgroundColor,
        HoverTopGradient = QuoteButtonHoverTopBackgroundColor,
        QuoteBottomGradient = QuoteButtonBottomBackgroundColor,
        QuoteTopGradient = QuoteButtonTopBackgroundColor,
        RfsButtonBottomGradient = QuoteButtonRfsBottomBackgroundColor,
        RfsButtonText = QuoteButtonRfsTextColor,
        RfsButtonTopGradient = QuoteButtonRfsTopBackgroundColor,
        SellText = QuoteButtonReceiveMainTextColor,
        ShowTicketBottomGradient = QuoteButtonShowTicketBottomBackgroundColor,
        ShowTicketTopGradient = QuoteButtonShowTicketTopBackgroundColor
    }
}
