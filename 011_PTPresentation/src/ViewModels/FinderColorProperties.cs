/*
 * Holds one color key, LabelColor, with value 0.
 */
namespace PTPresentation.ViewModels
{
    public enum FinderColorProperties
    {
        LabelColor
    }
}
