/*
 * Defines the color keys for an option quote view: grid border, backgrounds above and below the
 * money, repeat button states, hyperlink hover and quote or spread borders and backgrounds. The
 * eighteen main members take the values 0 to 17. Ten aliases follow, and each reuses one of those
 * values.
 */
namespace PTPresentation.ViewModels
{
    public enum OptionQuoteViewColorProperties
    {
        GridBorderColor,
        AboveTheMoneyBackgroundColor,
        BelowTheMoneyBackgroundColor,
        InvalidBidAskForegroundColor,
        OptionBackgroundColor,
        RepeatButtonPressedTopGradientColor,
        RepeatButtonPressedBottomGradientColor,
        RepeatButtonHoverTopGradientColor,
        RepeatButtonHoverBottomGradientColor,
        RepeatButtonPressedBorderColor,
        RepeatButtonHoverBorderColor,
        BidAskHyperlinkHoverColor,
        CashQuoteItemBackground,
        QuoteHeaderBackground,
        QuoteBorderColor,
        QuoteSelectedBorderColor,
        QuoteSpreadBorderColor,
        QuoteSpreadBackground,
        // The names the program's style adapter uses for the same keys.
        BidAskHyperlinkHoverForegroundColor = BidAskHyperlinkHoverColor,
        CashQuoteViewItemBackgroundColor = CashQuoteItemBackground,
        FxoBackgroundColor = OptionBackgroundColor,
        /// <summary>
        /// ItmBackgroundColor equals AboveTheMoneyBackgroundColor (1), and OtmBackgroundColor
        /// equals BelowTheMoneyBackgroundColor (2). A switch or dictionary cannot tell an alias
        /// from its target.
        /// </summary>
        ItmBackgroundColor = AboveTheMoneyBackgroundColor,
        OtmBackgroundColor = BelowTheMoneyBackgroundColor,
        QuoteHeaderBackgroundColor = QuoteHeaderBackground,
        QuoteViewItemBorderColor = QuoteBorderColor,
        QuoteViewItemSelectedBorderColor = QuoteSelectedBorderColor,
        SpreadBackgroundColor = QuoteSpreadBackground,
        SpreadBorderColor = QuoteSpreadBorderColor
    }
}
