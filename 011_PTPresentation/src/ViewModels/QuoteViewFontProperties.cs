namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font keys for instrument labels, instrument items and overlay text.
    /// </summary>
    public enum QuoteViewFontProperties
    {
        InstrumentLabelFont,
        InstrumentItemFont,
        OverlayTextFont,
        // The names the program's style adapter uses for the same keys.
        ItemFont = InstrumentItemFont,
        LabelFont = InstrumentLabelFont,
        SpreadItemFont = OverlayTextFont
    }
}
