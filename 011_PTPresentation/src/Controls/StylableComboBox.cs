using System.Windows.Controls;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Combo box of the order tickets.
    /// </summary>
    public class StylableComboBox : ComboBox
    {
    }
}
