namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colour keys for the quote view, covering the finder, expander, instrument and overlay text.
    /// </summary>
    public enum QuoteViewColorProperties
    {
        QuoteViewBackgroundColor,
        InstrumentFinderBackgroundColor,
        ExpanderBackgroundColor,
        InstrumentBackgroundColor,
        OverlayTextColor,
        OverlayGlowColor,
        // The names the program's style adapter uses for the same keys.
        BackgroundColor = QuoteViewBackgroundColor,
        FinderBackgroundColor = InstrumentFinderBackgroundColor,
        ItemBackgroundColor = InstrumentBackgroundColor
    }
}
