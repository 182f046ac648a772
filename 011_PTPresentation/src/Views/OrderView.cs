using System.Windows.Controls;

namespace PTPresentation.Views
{
    /// <summary>
    /// View of an order; its DataContext is an OrderViewModel.
    /// </summary>
    public class OrderView : UserControl
    {
    }
}
