/*
 * Date-edit calendar that takes its idea of today from the repository item's GetCustomToday
 * instead of the system clock. The Today button selects and commits that date. Custom painter and
 * info-args types are used, and the info args mark the day cell that equals the custom date.
 */
using System;
using System.ComponentModel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxVistaDateEditCalendar : VistaDateEditCalendar
    {
        public PTDevxVistaDateEditCalendar(PTDevxRepositoryItemDateEdit item, object editDate)
            : base(item, editDate)
        {
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new PTDevxRepositoryItemDateEdit Properties
        {
            get { return (PTDevxRepositoryItemDateEdit)base.Properties; }
        }

        protected override void OnTodayButtonClick(object sender, EventArgs e)
        {
            // Selects and commits the custom date rather than the system's current date.
            var today = Properties.GetCustomToday();
            SetSelection(today);
            OnDateTimeCommit(today, false);
        }

        protected override DateEditPainter CreatePainter()
        {
            return new PTDevxVistaDateEditPainter(this);
        }

        protected override DateEditInfoArgs CreateInfoArgs()
        {
            return new PTDevxVistaDateEditInfoArgs(this);
        }
    }

    public class PTDevxVistaDateEditInfoArgs : VistaDateEditInfoArgs
    {
        private DateTime fToday;

        public PTDevxVistaDateEditInfoArgs(DateEditCalendarBase calendar)
            : base(calendar)
        {
        }

        /// <summary>
        /// Refreshes the custom today before the base lays out the day cells, so
        /// UpdateCellAppearance compares against the current value.
        /// </summary>
        protected override void CalcDayNumberCells()
        {
            fToday = ((PTDevxVistaDateEditCalendar) Calendar).Properties.GetCustomToday();
            base.CalcDayNumberCells();
        }

        protected override void UpdateCellAppearance(DevExpress.XtraEditors.Calendar.DayNumberCellInfo cell)
        {
            // Uses exact DateTime equality, so a time part in the custom today keeps every cell
            // from being marked. The flag is set before the base call, so the base appearance
            // logic sees it.
            cell.Today = fToday == cell.Date;
            base.UpdateCellAppearance(cell);
        }
    }
}
