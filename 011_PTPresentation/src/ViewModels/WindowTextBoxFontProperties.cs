namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font key for the text boxes in a window.
    /// </summary>
    public enum WindowTextBoxFontProperties
    {
        TextBoxFont,
        // The names the program's style adapter uses for the same keys.
        DefaultTextBoxFont = TextBoxFont
    }
}
