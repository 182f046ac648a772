using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Editable combo box of lot sizes; TextChanged reports each change of the typed text.
    /// </summary>
    public class LotsComboBox : StylableComboBox
    {
        public LotsComboBox()
        {
            this.IsEditable = true;
        }

        public event TextChangedEventHandler TextChanged
        {
            add { this.AddHandler(TextBoxBase.TextChangedEvent, value); }
            remove { this.RemoveHandler(TextBoxBase.TextChangedEvent, value); }
        }
    }
}
