namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colours and fonts of the quote view.
    /// </summary>
    public class QuoteViewStyle : ColorFontStyle<QuoteViewColorProperties, QuoteViewFontProperties>
    {
        private static readonly QuoteViewStyle instance = new QuoteViewStyle();

        private QuoteViewStyle()
        {
        }

        public static QuoteViewStyle Instance
        {
            get { return instance; }
        }
    }
}
