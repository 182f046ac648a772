namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font keys for the option quote view.
    /// </summary>
    public enum OptionQuoteViewFontProperties
    {
        MainHeaderFont,
        BidAskHeaderFont,
        BelowTheMoneyFont,
        AboveTheMoneyFont,
        StrikeFont,
        QuoteTitleFont,
        QuoteSpreadFont,
        // The names the program's style adapter uses for the same keys.
        ItmFont = AboveTheMoneyFont,
        OtmFont = BelowTheMoneyFont
    }
}
