namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font keys for the quote button header and body.
    /// </summary>
    public enum QuoteButtonFontProperties
    {
        QuoteButtonHeaderFont,
        QuoteButtonFont,
        // The names the program's style adapter uses for the same keys.
        HeaderFont = QuoteButtonHeaderFont,
        PriceFont = QuoteButtonFont
    }
}
