/*
 * Calendar shown in the date editor popup. It styles the today button, header and content from the
 * repository item's window and date-picker styles, and draws through PTDevxDateEditPainter. It
 * also makes the today button take its date from the item's GetCustomToday.
 */
using System;
using System.ComponentModel;
using EvtaTro.Tools.Common.UI.DevEx.Forms;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.KeyboardHandler;
using DevExpress.XtraEditors.Repository;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxDateEditCalendar : DateEditCalendar
    {
        public PTDevxDateEditCalendar(PTDevxRepositoryItemDateEdit item, object editDate)
            : base(item, editDate)
        {
            // Both styles are resolved from the repository item's settings. The window style
            // supplies only the font; the date-picker style supplies all the colors.
            WindowStyle windowStyle = DateEditControl.GetStyle<WindowStyle>(item.WindowStyle);
            DatePickerStyle style = DateEditControl.GetStyle<DatePickerStyle>(item.DatePickerStyle);

            TodayButton.Appearance.Font      = windowStyle.textBoxFont.ToCLRFont();
            TodayButton.Appearance.ForeColor = style.todayButtonForeColor.ToCLRColor();
            TodayButton.Appearance.BackColor = style.todayButtonBackColor.ToCLRColor();

            HeaderAppearanceCore.Font      = windowStyle.textBoxFont.ToCLRFont();
            HeaderAppearanceCore.ForeColor = style.headerForeColor.ToCLRColor();
            HeaderAppearanceCore.BackColor = style.headerBackColor.ToCLRColor();

            // Only the back color of the day area is set; its font and fore color stay as the base
            // calendar has them.
            CalendarAppearanceCore.BackColor            = style.contentBackColor.ToCLRColor();
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new PTDevxRepositoryItemDateEdit Properties
        {
            // Direct cast, so a base item of another type throws InvalidCastException here instead
            // of returning null.
            get { return (PTDevxRepositoryItemDateEdit)base.Properties; }
        }

        /// <summary>
        /// The base handler is not called, so the day used is whatever GetCustomToday returns.
        /// </summary>
        protected override void OnTodayButtonClick(object sender, EventArgs e)
        {
            DateTime newDate = Properties.GetCustomToday();

            // Moves the calendar selection to that day before committing it to the editor value.
            SetSelection(newDate);
            OnDateTimeCommit(newDate, false);
        }

        protected override DateEditPainter CreatePainter()
        {
            return new PTDevxDateEditPainter(this);
        }
    }
}
