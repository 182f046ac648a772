/*
 * Popup form for the custom combo box, built around a PTPopupListBox. When the owner has a
 * StyleHelper, the form applies it to the list box on creation and to both scroll bars before each
 * showing. Without one, the list box's scroll info painter takes the owner's ScrollBarStyle
 * instead.
 */
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    internal class PTPopupListBoxForm : PopupListBoxForm
    {
        public PTPopupListBoxForm(ComboBoxEdit ownerEdit)
            :base(ownerEdit) { }

        /// <summary>
        /// Null if the owner is not a PTDevxComboBoxEdit. Both overrides below read it without a
        /// check, so the owner must be that type.
        /// </summary>
        public new PTDevxComboBoxEdit OwnerEdit
        {
            get
            {
                return base.OwnerEdit as PTDevxComboBoxEdit;
            }
        }

        protected override PopupListBox CreateListBox()
        {
            var listBox = new PTPopupListBox(this);
            if (OwnerEdit.StyleHelper != null)
                OwnerEdit.StyleHelper.ApplyStyleToControl(listBox);
            return listBox;
        }

        protected override void OnBeforeShowPopup()
        {
            base.OnBeforeShowPopup();
            // If the list box is not the custom type, nothing is restyled.
            PTPopupListBox listBox = ListBox as PTPopupListBox;
            if (listBox != null)
            {
                if (OwnerEdit.StyleHelper != null)
                {
                    OwnerEdit.StyleHelper.ApplyStyleToControl(listBox.HScroll);
                    OwnerEdit.StyleHelper.ApplyStyleToControl(listBox.VScroll);
                }
                else
                {
                    // With no StyleHelper, the owner's ScrollBarStyle is handed to the scroll info
                    // painter instead.
                    listBox.ScrollInfo.UpdatePainterStyle(OwnerEdit.ScrollBarStyle);
                }
            }
        }
    }
}
