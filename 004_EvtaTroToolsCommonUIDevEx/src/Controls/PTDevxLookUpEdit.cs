/*
 * Look-up editor built the same way as the combo box. Its static constructor registers
 * PTDevxRepositoryItemLookUpEdit, and WindowStyle passes through to that item. The popup form it
 * creates reads WindowStyle back to style its scroll bar and painter.
 */
using System.ComponentModel;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxLookUpEdit : LookUpEdit
    {
        static PTDevxLookUpEdit()
        {
            PTDevxRepositoryItemLookUpEdit.RegisterEditor();
        }
        
        public PTDevxLookUpEdit()
        {
            
        }

        public IWindowStyle WindowStyle
        {
            get { return Properties.WindowStyle; }
            set { Properties.WindowStyle = value; }
        }

        /// <summary>
        /// Key under which the custom repository item is found, so it must match the registered
        /// name.
        /// </summary>
        public override string EditorTypeName
        {
            get { return "PTDevxLookUpEdit"; }
        }

        /// <summary>
        /// Null when the base item is not the custom type, which would make WindowStyle throw.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new PTDevxRepositoryItemLookUpEdit Properties
        {
            get { return base.Properties as PTDevxRepositoryItemLookUpEdit; }
        }

        protected override PopupBaseForm CreatePopupForm()
        {
            return new PTPopupLookUpEditForm(this);
        }
    }
}
