/*
 * Look-up popup form that replaces the scroll bar its base class creates with a PTVScrollBar drawn
 * in the owner's window style. It uses reflection to find the base's scrollBar field and
 * ScrollBar_Scroll handler by name. It then detaches and disposes the original bar, builds the new
 * one, wires the same handler to it, and writes it back into that field. The popup painter also
 * takes the window style.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;
using VScrollBar = DevExpress.XtraEditors.VScrollBar;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    internal class PTPopupLookUpEditForm : PopupLookUpEditForm
    {
        /// <summary>
        /// The base's scroll handler, bound to this form. It is null if no method by that name was
        /// found, and then the new bar gets no handler.
        /// </summary>
        private readonly ScrollEventHandler m_onScrollHandler;
        /// <summary>
        /// Null if the field is not found; then the original bar is kept and no replacement is
        /// made.
        /// </summary>
        private readonly FieldInfo m_scrollBarInfo;
        public PTPopupLookUpEditForm(LookUpEdit ownerEdit) : base(ownerEdit)
        {
            MethodInfo prshOnMouseWheel = GetMemberInfo<MethodInfo>("ScrollBar_Scroll");
            if (prshOnMouseWheel != null)
            {
                m_onScrollHandler = Delegate.CreateDelegate(typeof (ScrollEventHandler), this, prshOnMouseWheel)
                                    as ScrollEventHandler;
            }
            m_scrollBarInfo = GetMemberInfo<FieldInfo>("scrollBar");
            // Disposal must come first. ResetScrollBar overwrites the field, after which the
            // original bar could no longer be reached to unsubscribe, remove and dispose it.
            DisposeScrollBar();
            ResetScrollBar();
        }

        public new PTDevxLookUpEdit OwnerEdit
        {
            get
            {
                return base.OwnerEdit as PTDevxLookUpEdit;
            }
        }

        private IWindowStyle WindowStyle
        {
            get
            {
                // Resolved through ControlHelpers from the owner's WindowStyle on every read; it
                // relies on the owner being a PTDevxLookUpEdit.
                return ControlHelpers.GetWindowStyle(OwnerEdit.WindowStyle);
            }
        }

        private void DisposeScrollBar()
        {
            // With no field info, or a value that is not a VScrollBar, nothing is removed.
            VScrollBar vScrollBar = m_scrollBarInfo?.GetValue(this) as VScrollBar;
            if (vScrollBar != null)
            {
                UnsubscribeFromScroll(vScrollBar);
                Controls.Remove(vScrollBar);
                vScrollBar.Dispose();
            }
        }
        
        private void UnsubscribeFromScroll(VScrollBar vScrollBar)
        {
            if (m_onScrollHandler != null)
            {
                vScrollBar.Scroll -= m_onScrollHandler;
            }
        }

        private void ResetScrollBar()
        {
            if (m_scrollBarInfo != null)
            {
                PTVScrollBar vScrollBar = new PTVScrollBar(WindowStyle);
                SubscribeToScroll(vScrollBar);
                // The new bar gets auto sizing and a copy of the form's look-and-feel before it is
                // added and stored.
                vScrollBar.ScrollBarAutoSize = true;
                vScrollBar.LookAndFeel.Assign(Properties.LookAndFeel);
                Controls.Add(vScrollBar);
                // Writing into the base field lets base-class code that reads this field see the
                // new bar.
                m_scrollBarInfo.SetValue(this, vScrollBar);
            }
        }
        private void SubscribeToScroll(PTVScrollBar vScrollBar)
        {
            if (m_onScrollHandler != null)
            {
                vScrollBar.Scroll += m_onScrollHandler;
            }
        }

        /// <summary>
        /// Looks the member up on the runtime type of this form rather than on a fixed base type.
        /// </summary>
        private T GetMemberInfo<T>(string memberName)
            where T : MemberInfo
        {
            return ControlHelpers.GetMemberInfo<T>(GetType(), memberName); 
        }

        protected override PopupBaseFormPainter CreatePainter()
        {
            return new PTPopupLookUpFormPainter(WindowStyle);
        }
    }
}
