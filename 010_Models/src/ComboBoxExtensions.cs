/*
 * Extension methods that fill an IComboBox: they set its data source, display member and value
 * member, and select an item only when the index falls inside the list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Models
{
    public static class ComboBoxExtensions
    {
        public static void ClearControl(this IComboBox dataCtrl)
        {
            // Passing an empty object array with index -1 sends the call through the generic
            // overloads, so the control keeps no items and no selection.
            dataCtrl.SetControl(new object[] { }, -1);
        }

		public static void SetControl<T>(this IComboBox dataCtrl, IList<T> list, int selectedIndex = -1)
		{
			dataCtrl.SetControl(list, string.Empty, string.Empty, selectedIndex);
		}

		/// <summary>
		/// Sets the control.
		/// </summary>
		/// <param name="dataCtrl">The data control.</param>
		/// <param name="list">The list.</param>
		/// <param name="selectedIndex">Index of the selected.</param>
		public static void SetControl<T>(this IComboBox dataCtrl, IList<T> list, string displayMember, string valueMember, int selectedIndex = -1)
        {
            dataCtrl.DataSource = list;
            dataCtrl.DisplayMember = displayMember;
            dataCtrl.ValueMember = valueMember;

            // The default -1 and any index of Count or more leave SelectedIndex as it is; for
            // example, index 3 on a three-item list is skipped.
            if (selectedIndex > -1 && selectedIndex < list.Count)
            {
                dataCtrl.SelectedIndex = selectedIndex;
            }
        }
    }
}
