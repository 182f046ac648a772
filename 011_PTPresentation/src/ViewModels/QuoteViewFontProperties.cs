namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font keys for instrument labels, instrument items and overlay text.
    /// </summary>
    public enum QuoteViewFontProperties
    {
        InstrumentLabelFont,
        InstrumentItemFont,
        OverlayTextFont
    }
}
