/*
 * Date edit repository item that registers itself under its own editor name and hides the clear
 * button by default. Subscribers to CustomToday, stored in the inherited Events list, can supply
 * the calendar's "today". Day cells are painted from a DatePickerStyle: selected and hovered cells
 * get the style's back colours and the day matching that "today" gets its fore colour. Assign
 * copies the CustomToday subscribers and both style objects.
 */
using System;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Repositories {
	public class PTDevxRepositoryItemDateEdit : RepositoryItemDateEdit {

		internal const string EditorName = "PTDevxDateEdit";
		static PTDevxRepositoryItemDateEdit() {
			// Key for the CustomToday entry in Events, compared by identity only; it is set before
			// Register runs.
			fCustomToday = new object();
			Register();
		}

		public PTDevxRepositoryItemDateEdit() {
			ShowClear = false;
		}

		public static void Register() {
			EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo(EditorName, typeof(PTDevxDateEdit), typeof(PTDevxRepositoryItemDateEdit), typeof(DateEditViewInfo), new ButtonEditPainter(), true));
		}

		public override string EditorTypeName {
			get {
				return EditorName;
			}
		}

		internal bool IsVistaDisplayModeInternal {
			get {
				return IsVistaDisplayMode();
			}
		}

		public WindowStyle WindowStyle { get; set; }
		public DatePickerStyle DatePickerStyle { get; set; }

		private static readonly object fCustomToday;

		public event EventHandler<CustomTodayEventArgs> CustomToday {
			add {
				Events.AddHandler(fCustomToday, value);
			}
			remove {
				Events.RemoveHandler(fCustomToday, value);
			}
		}

		/// <summary>
		/// With no subscriber, local midnight of the current local day is returned.
		/// </summary>
		public DateTime GetCustomToday() {
			// All subscribers run in order on one args object, so the value the last one leaves in
			// e.Today is returned.
			EventHandler<CustomTodayEventArgs> handler = (EventHandler<CustomTodayEventArgs>)Events[fCustomToday];
			if (handler == null) return DateTime.Today;
			CustomTodayEventArgs e = new CustomTodayEventArgs();
			handler(this, e);
			return e.Today;
		}

		protected override void RaiseCustomDrawDayNumberCell(CustomDrawDayNumberCellEventArgs e) {
			DatePickerStyle ds = DateEditControl.GetStyle<DatePickerStyle>(DatePickerStyle);
			// Selected wins over highlighted for the back colour; the fore colour for "today" is
			// set on its own, so a selected "today" cell gets both.
			if (e.Selected) {
				e.Style.BackColor = ds.dayCellSelectedBackColor.ToCLRColor();
			} else if (e.Highlighted) {
				e.Style.BackColor = ds.dayCellHoverBackColor.ToCLRColor();
			}
			// Only the date parts are compared, and GetCustomToday runs again for each cell drawn.
			if (e.Date.Date == GetCustomToday().Date) {
				e.Style.ForeColor = ds.dayCellForeColor.ToCLRColor();
			}
			base.RaiseCustomDrawDayNumberCell(e);
		}

		public override void Assign(RepositoryItem item) {
			base.Assign(item);
			BeginUpdate();
			try {
				// The item must be a PTDevxRepositoryItemDateEdit; the direct cast throws
				// InvalidCastException otherwise.
				PTDevxRepositoryItemDateEdit source = (PTDevxRepositoryItemDateEdit)item;
				// Combines the source's delegate chain with this item's, so handlers already here
				// stay and the source's are added after them.
				Events.AddHandler(fCustomToday, source.Events[fCustomToday]);
				this.WindowStyle = source.WindowStyle;
				this.DatePickerStyle = source.DatePickerStyle;
			}
			finally {
				EndUpdate();
			}
		}
	}
}
