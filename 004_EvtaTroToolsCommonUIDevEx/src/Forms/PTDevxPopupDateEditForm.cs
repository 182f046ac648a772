using System;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Popup;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;

namespace EvtaTro.Tools.Common.UI.DevEx.Forms
{
    /// <summary>
    /// Calendar drop-down of a PTDevxDateEdit: the themed calendar of its repository item, and a
    /// picked date that validateDateTime refuses is not taken.
    /// </summary>
    public class PTDevxPopupDateEditForm : PopupDateEditForm
    {
        public ValidateDateSelectedDelegate validateDateTime;

        public PTDevxPopupDateEditForm(PTDevxDateEdit ownerEdit) : base(ownerEdit)
        {
        }

        protected override DateEditCalendar CreateCalendar()
        {
            var item = (PTDevxRepositoryItemDateEdit) OwnerEdit.Properties;
            if (item.IsVistaDisplayModeInternal)
                return new PTDevxVistaDateEditCalendar(item, OwnerEdit.EditValue);
            return new PTDevxDateEditCalendar(item, OwnerEdit.EditValue);
        }

        /// <summary>
        /// A refused date leaves the value and the open drop-down as they are.
        /// </summary>
        protected override void OnDateTimeCommit(object value, bool cancel)
        {
            if (!cancel && value is DateTime && validateDateTime != null && !validateDateTime((DateTime) value))
                return;

            base.OnDateTimeCommit(value, cancel);
        }
    }
}
