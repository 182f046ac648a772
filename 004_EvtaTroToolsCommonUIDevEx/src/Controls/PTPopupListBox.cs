/*
 * List box for the combo box popup. It creates a ListBoxControlHelper over itself and exposes the
 * helper's scroll info and scroll bars, so the popup form can restyle them before showing.
 */
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    internal class PTPopupListBox : PopupListBox
    {
        /// <summary>
        /// Built in the constructor and kept for the list box's lifetime; the three properties only
        /// read from it.
        /// </summary>
        private readonly ListBoxControlHelper m_helper;

        public PTPopupListBox(PopupListBoxForm ownerForm)
            :base(ownerForm)
        {
            m_helper = new ListBoxControlHelper(this);
        }

        internal PTListBoxScrollInfo ScrollInfo
        {
            get { return m_helper.ScrollInfo; }
        }

        internal PTHScrollBar HScroll
        {
            get { return m_helper.HScroll; }
        }

        internal PTVScrollBar VScroll
        {
            get { return m_helper.VScroll; }
        }
    }
}
