/*
 * Four color keys for context menu items and their border, numbered 0 to 3.
 */
namespace PTPresentation.ViewModels
{
    public enum MainFormColorProperties
    {
        ContextMenuItemBackColor,
        ContextMenuItemSelectedForeColor,
        ContextMenuItemSelectedBackColor,
        ContextMenuBorderColor
    }
}
