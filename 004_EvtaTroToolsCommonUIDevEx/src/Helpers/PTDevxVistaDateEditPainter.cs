/*
 * Calendar painter that marks as today the date from the properties' GetCustomToday rather than
 * the system clock. DrawMonthNumbers stores that date before the base painter draws the day cells.
 * Each DrawDayCell then compares the cell's date against it before delegating.
 */
using System;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Repository;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
	public class PTDevxVistaDateEditPainter : VistaDateEditPainter
	{
		private DateTime fToday;

		public PTDevxVistaDateEditPainter(DateEditCalendarBase calendar) : base(calendar)
		{
		}

		protected override void DrawDayCell(CalendarObjectInfoArgs info, DayNumberCellInfo cell)
		{
			cell.Today = cell.Date == fToday;
			base.DrawDayCell(info, cell);
		}

		protected override void DrawMonthNumbers(CalendarObjectInfoArgs info)
		{
			fToday = ((PTDevxVistaDateEditCalendar)Calendar).Properties.GetCustomToday();
			base.DrawMonthNumbers(info);
		}
	}
}
