/*
 * Defines the color keys for window controls: a drop-down highlight, text box backgrounds, and
 * scroll bar parts in normal, hover, pressed and disabled states. The sixteen main members take
 * the values 0 to 15. Three aliases reuse earlier values.
 */
namespace PTPresentation.ViewModels
{
    public enum WindowColorProperties
    {
        DropDownHighlightColor,
        TextBoxBackColor,
        TextBoxReadOnlyBackColor,
        ScrollBarBackColor,
        ScrollBarBorderColor,
        ScrollBarDisabledBorderColor,
        ScrollBarThumbColor,
        ScrollBarThumbHoverColor,
        ScrollBarThumbPressedColor,
        ScrollBarArrowColor,
        ScrollBarArrowHoverColor,
        ScrollBarArrowPressedColor,
        ScrollBarArrowDisabledColor,
        ScrollBarArrowBackColor,
        ScrollBarArrowHoverBackColor,
        ScrollBarArrowPressedBackColor,
        // The names the program's style adapter uses for the same keys.
        FontTextBoxBackgroundColor = TextBoxBackColor,
        /// <summary>
        /// FontTextBoxReadOnlyBackgroundColor equals TextBoxReadOnlyBackColor (2), and
        /// ScrollBarBackgroundColor equals ScrollBarBackColor (3).
        /// </summary>
        FontTextBoxReadOnlyBackgroundColor = TextBoxReadOnlyBackColor,
        ScrollBarBackgroundColor = ScrollBarBackColor
    }
}
