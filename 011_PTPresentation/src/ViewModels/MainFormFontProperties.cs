/*
 * Holds one font key, for context menu items, with value 0.
 */
namespace PTPresentation.ViewModels
{
    public enum MainFormFontProperties
    {
        ContextMenuItemFont
    }
}
