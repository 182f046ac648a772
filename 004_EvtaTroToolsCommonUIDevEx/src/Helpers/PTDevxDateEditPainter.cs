using System;
using System.Drawing;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
	public class PTDevxDateEditPainter : DateEditPainter
	{
		private DateTime fToday;

		public PTDevxDateEditPainter(DateEditCalendarBase calendar) : base(calendar)
		{
		}

		protected override void DrawDayCell(CalendarObjectInfoArgs info, DayNumberCellInfo cell)
		{
			// Today is compared by date only and taken from the configured custom today set in
			// DrawMonthNumbers, not the system clock.
			cell.Today = cell.Date.Date == fToday.Date;
			base.DrawDayCell(info, cell);

			//Set the rectangle for the cell bounds and fill the cell
			if (cell.Selected || cell.IsHot)
			{
				//fill the background with the hot color
				using (var b = new SolidBrush(cell.Appearance.BackColor))
				{
					cell.Cache.FillRectangle(b, cell.Bounds);
				}

				//draw the text with the selected color
				using (var b = new SolidBrush(cell.Appearance.ForeColor))
				{
					DrawDayCellText(cell, b);
				}
			}

			// Today's cell text is drawn again and framed after any hot fill, so the mark stays
			// visible on a selected or hot day.
			if (cell.Today)
			{
				//draw the text with the Hot color
				using (var b = new SolidBrush(cell.Appearance.ForeColor))
				{
					DrawDayCellText(cell, b);
				}

				DrawTodayFrame(info, cell.Bounds);
			}
		}

		public override void DrawDayCellText(DayNumberCellInfo cell, Brush brush)
		{
			cell.Graphics.DrawString(cell.Text, cell.Appearance.Font, brush, cell.TextBounds, cell.Appearance.GetStringFormat());
		}

		/// <summary>
		/// Draws a frame indicating the current date
		/// </summary>
		/// <remarks>Since only the border for the today button is rendered the fill color isn't passed to the method</remarks>
		/// <param name="info">DateNavigatorInfo for the button to draw</param>
		protected override void DrawTodayFrame(CalendarObjectInfoArgs info, Rectangle bounds)
		{
			//make the border the hot color
			using (var todayFrame = new Pen(DateEditControl.GetStyle<DatePickerStyle>(((PTDevxDateEditCalendar)this.Calendar).Properties.DatePickerStyle).todayCellBorderColor.ToCLRColor()))
			{
				info.Cache.DrawRectangle(todayFrame, bounds);
			}
		}

		protected override void DrawMonthNumbers(CalendarObjectInfoArgs info)
		{
			// The custom today is read once per month draw, before the base class draws the day
			// cells that use it.
			fToday = ((PTDevxDateEditCalendar)Calendar).Properties.GetCustomToday();
			base.DrawMonthNumbers(info);
		}
	}
}
