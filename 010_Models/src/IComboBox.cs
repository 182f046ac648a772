using System;
using System.Collections;
using System.Windows.Forms;

namespace Models
{
    /// <summary>
    /// A combo box that list items are bound to (PTListItem.SetControl, ComboBoxExtensions).
    /// </summary>
    public interface IComboBox
    {
        event EventHandler SelectedIndexChanged;

        object DataSource { get; set; }

        string DisplayMember { get; set; }

        string ValueMember { get; set; }

        int SelectedIndex { get; set; }

        object SelectedItem { get; }

        IList Items { get; }

        ComboBoxStyle DropDownStyle { get; set; }
    }
}
