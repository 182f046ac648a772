namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font keys for the quote button header and body.
    /// </summary>
    public enum QuoteButtonFontProperties
    {
        QuoteButtonHeaderFont,
        QuoteButtonFont
    }
}
