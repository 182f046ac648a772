namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font key for the text boxes in a window.
    /// </summary>
    public enum WindowTextBoxFontProperties
    {
        TextBoxFont
    }
}
