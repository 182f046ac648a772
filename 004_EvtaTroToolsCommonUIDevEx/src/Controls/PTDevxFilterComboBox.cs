/*
 * Filter combo box editor whose settings are held in a PTDevxRepositoryItemFilterComboBox and
 * whose popups take the application's styling. The static constructor registers that repository
 * item, which lets Properties return the custom type. StyleHelper, ScrollBarStyle and WindowStyle
 * only forward to Properties. When the checked-list popup is built, the scroll bars of its list
 * boxes are styled, and the popup form is replaced by PTFilterCheckedPopupContainerForm.
 */
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.Base.CheckedColumnFilterPopup;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    internal class PTDevxFilterComboBox : FilterComboBox
    {
        /// <summary>
        /// Runs once, before the first instance is created, so the registration under
        /// EditorTypeName exists when the base constructor creates the repository item.
        /// </summary>
        static PTDevxFilterComboBox()
        {
            PTDevxRepositoryItemFilterComboBox.RegisterEditor();
        }

        public PTDevxFilterComboBox() {}

        public StyleHelper StyleHelper
        {
            get { return Properties.StyleHelper; }
            set
            {
                Properties.StyleHelper = value;
            }
        }

        public IScrollBarStyle ScrollBarStyle
        {
            get { return Properties.ScrollBarStyle; }
            set
            {
                Properties.ScrollBarStyle = value;
            }
        }

        public IWindowStyle WindowStyle
        {
            get { return Properties.WindowStyle; }
            set
            {
                Properties.WindowStyle = value;
            }
        }

        public override string EditorTypeName
        {
            get { return "PTDevxFilterComboBox"; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new PTDevxRepositoryItemFilterComboBox Properties
        {
            // Uses as, so this yields null if the repository item is of any other type.
            get { return base.Properties as PTDevxRepositoryItemFilterComboBox; }
        }

        /// <summary>
        /// Only direct children of the popup are inspected. With a StyleHelper, both scroll bars of
        /// each list box are styled through it; without one, the scroll painter is updated from
        /// ScrollBarStyle instead.
        /// </summary>
        protected override PopupContainerControl CreatePopupCheckListControl()
        {
            PopupContainerControl popupCheckListControl = base.CreatePopupCheckListControl();

            foreach (var control in popupCheckListControl.Controls)
            {
                if (control is BaseListBoxControl baseListBoxControl)
                {
                    ListBoxControlHelper listHelper = new ListBoxControlHelper(baseListBoxControl);

                    if (StyleHelper != null)
                    {
                        StyleHelper.ApplyStyleToControl(listHelper.HScroll);
                        StyleHelper.ApplyStyleToControl(listHelper.VScroll);
                    }
                    else
                    {
                        listHelper.ScrollInfo.UpdatePainterStyle(ScrollBarStyle);
                    }
                }
            }

            return popupCheckListControl;
        }

        /// <summary>
        /// Without a PopupControl, no popup form is created and null is returned.
        /// </summary>
        protected override PopupBaseForm CreatePopupForm()
        {
            if (Properties.PopupControl != null)
                return new PTFilterCheckedPopupContainerForm(this);
            return null;
        }
    }
}
