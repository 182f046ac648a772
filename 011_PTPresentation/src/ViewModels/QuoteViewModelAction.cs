/*
 * Two activation values for a quote view model: Activated (0) and Deactivated (1).
 */
namespace PTPresentation.ViewModels
{
    public enum QuoteViewModelAction
    {
        Activated,
        Deactivated
    }
}
