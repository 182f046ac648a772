// Stand-in for Telerik UI for WinForms (no registry serves it): the date-time picker and its drop-down
// calendar, built as the element tree the project walks, on plain WinForms. Own code, written from the
// project's callers.
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI
{
    public enum DayNameFormat { Full, Short, FirstLetter, FirstTwoLetters, Shortest }

    public class CalendarVisualElement : LightVisualElement { }
    public class CalendarStatusElement : LightVisualElement { }

    /// <summary>The header: previous and next buttons around the title.</summary>
    public class CalendarNavigationElement : LightVisualElement
    {
        internal readonly RadButtonElement Previous = new RadButtonElement { Text = "<" }, Next = new RadButtonElement { Text = ">" };
        public CalendarNavigationElement()
        {
            foreach (var b in new[] { Previous, Next })
            {
                b.ButtonFillElement.Visibility = b.BorderElement.Visibility = ElementVisibility.Hidden;
                Children.Add(b);
            }
        }
        internal override void ArrangeChildren(Rectangle r)
        {
            int w = r.Height + 4;
            Previous.Arrange(new Rectangle(r.X + 2, r.Y + 2, w, r.Height - 4));
            Next.Arrange(new Rectangle(r.Right - w - 2, r.Y + 2, w, r.Height - 4));
        }
    }

    public class CalendarCellElement : LightVisualElement
    {
        internal int Column;
        internal bool OtherMonth;
        public virtual DateTime Date { get => G(DateTime.MinValue); set => S(value); }
        public virtual int Row { get => G(0); set => S(value); }
        public virtual bool Selected { get => G(false); set => S(value); }
        public virtual bool Today { get => G(false); set => S(value); }
        internal override void PaintSelf(Graphics g)
        {
            if (Selected && BackColor.IsEmpty) g.FillRectangle(SystemBrushes.Highlight, Bounds);
            base.PaintSelf(g);
        }
        internal override void PaintOverlay(Graphics g) =>
            DrawText(g, Text, Font, OtherMonth ? Color.FromArgb(110, ForeColor) : ForeColor, Bounds, false);
    }

    /// <summary>Seven columns: row 0 holds the day names, rows 1 to 6 the days.</summary>
    public class CalendarTableElement : LightVisualElement
    {
        internal override void ArrangeChildren(Rectangle r)
        {
            foreach (CalendarCellElement c in Children)
            {
                int x0 = r.X + r.Width * c.Column / 7, x1 = r.X + r.Width * (c.Column + 1) / 7;
                int y0 = r.Y + r.Height * c.Row / 7, y1 = r.Y + r.Height * (c.Row + 1) / 7;
                c.Arrange(new Rectangle(x0, y0, x1 - x0, y1 - y0));
            }
        }
    }

    public class MonthViewElement : CalendarVisualElement
    {
        public MonthViewElement() { Children.Add(TableElement = new CalendarTableElement()); }
        public virtual CalendarTableElement TableElement { get; }
    }

    /// <summary>Navigation on top, the month in the middle, the status footer at the bottom.</summary>
    public class RadCalendarElement : LightVisualElement
    {
        public RadCalendarElement()
        {
            Children.Add(CalendarNavigationElement = new CalendarNavigationElement { BackColor = SystemColors.Control });
            Children.Add(CalendarVisualElement = new MonthViewElement());
            Children.Add(CalendarStatusElement = new CalendarStatusElement { BackColor = SystemColors.Control, Margin = new Padding(0, 1, 0, 0) });
        }
        public virtual CalendarNavigationElement CalendarNavigationElement { get; }
        public virtual CalendarStatusElement CalendarStatusElement { get; }
        public virtual CalendarVisualElement CalendarVisualElement { get; }
        internal override void ArrangeChildren(Rectangle r)
        {
            int nav = Font.Height + 10;
            int foot = CalendarStatusElement.Visibility == ElementVisibility.Collapsed ? 0 : Font.Height + 16;
            CalendarNavigationElement.Arrange(Deflate(new Rectangle(r.X, r.Y, r.Width, nav), CalendarNavigationElement.Margin));
            CalendarVisualElement.Arrange(Deflate(new Rectangle(r.X, r.Y + nav, r.Width, r.Height - nav - foot), CalendarVisualElement.Margin));
            CalendarStatusElement.Arrange(Deflate(new Rectangle(r.X, r.Bottom - foot, r.Width, foot), CalendarStatusElement.Margin));
        }
    }

    public class RadCalendarDay
    {
        public RadCalendarDay(DateTime date) { Date = date; }
        public DateTime Date { get; set; }
    }

    public class RenderElementEventArgs : EventArgs
    {
        public RenderElementEventArgs(LightVisualElement element, RadCalendarDay day) { Element = element; Day = day; }
        public LightVisualElement Element { get; }
        public RadCalendarDay Day { get; }
    }
    public delegate void RenderElementEventHandler(object sender, RenderElementEventArgs e);

    /// <summary>A month calendar; a click on a day or on the today button picks a date.</summary>
    public class RadCalendar : RadControl
    {
        DateTime focused = DateTime.Today, selected = DateTime.Today;
        internal CultureInfo Culture = CultureInfo.CurrentCulture;
        internal event EventHandler DatePicked;

        public RadCalendar()
        {
            RootElement = CalendarElement = new RadCalendarElement { BackColor = SystemColors.Window };
            TodayButton = new RadButtonElement { Text = "Today", Margin = new Padding(2) };
            CalendarElement.CalendarStatusElement.Children.Add(TodayButton);
            var table = ((MonthViewElement)CalendarElement.CalendarVisualElement).TableElement;
            for (int i = 0; i < 49; i++) table.Children.Add(new CalendarCellElement { Row = i / 7, Column = i % 7 });
            CalendarElement.CalendarNavigationElement.Previous.Click += (s, e) => ShowMonth(focused.AddMonths(-1));
            CalendarElement.CalendarNavigationElement.Next.Click += (s, e) => ShowMonth(focused.AddMonths(1));
            TodayButton.Click += (s, e) => Pick(DateTime.Today);
            Size = new Size(224, 212);
            ShowFooter = false;
            UpdateCells();
        }
        public virtual RadCalendarElement CalendarElement { get; }
        public virtual RadButtonElement TodayButton { get; }
        public event RenderElementEventHandler ElementRender;
        public virtual bool ShowFooter
        {
            get => CalendarElement.CalendarStatusElement.Visibility != ElementVisibility.Collapsed;
            set => CalendarElement.CalendarStatusElement.Visibility = value ? ElementVisibility.Visible : ElementVisibility.Collapsed;
        }
        string titleFormat = "MMMM yyyy";
        public virtual string TitleFormat { get => titleFormat; set { titleFormat = value; UpdateCells(); } }
        DayNameFormat dayNameFormat = DayNameFormat.FirstTwoLetters;
        public virtual DayNameFormat DayNameFormat { get => dayNameFormat; set { dayNameFormat = value; UpdateCells(); } }

        internal DateTime SelectedDate => selected;
        internal void Select(DateTime date)
        {
            selected = date.Date;
            ShowMonth(date);
        }
        void ShowMonth(DateTime date)
        {
            focused = new DateTime(date.Year, date.Month, 1);
            UpdateCells();
        }
        void Pick(DateTime date)
        {
            selected = date.Date;
            DatePicked?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Fills the cells for the shown month, then lets ElementRender restyle each day.</summary>
        internal void UpdateCells()
        {
            var cal = Culture.DateTimeFormat;
            CalendarElement.CalendarNavigationElement.Text = focused.ToString(TitleFormat, Culture);
            int first = ((int)focused.DayOfWeek - (int)cal.FirstDayOfWeek + 7) % 7;
            var start = focused.AddDays(-first);
            var table = ((MonthViewElement)CalendarElement.CalendarVisualElement).TableElement;
            foreach (CalendarCellElement c in table.Children)
            {
                if (c.Row == 0)
                {
                    var day = (DayOfWeek)(((int)cal.FirstDayOfWeek + c.Column) % 7);
                    c.Text = DayName(cal, day);
                    continue;
                }
                var date = start.AddDays((c.Row - 1) * 7 + c.Column);
                c.Date = date;
                c.Text = date.Day.ToString(Culture);
                c.Today = date == DateTime.Today;
                c.Selected = date == selected;
                c.OtherMonth = date.Month != focused.Month;
                c.Visibility = ElementVisibility.Visible;
                ElementRender?.Invoke(this, new RenderElementEventArgs(c, new RadCalendarDay(date)));
            }
            Invalidate();
        }
        string DayName(DateTimeFormatInfo f, DayOfWeek d)
        {
            switch (DayNameFormat)
            {
                case DayNameFormat.Full: return f.GetDayName(d);
                case DayNameFormat.Short: return f.GetAbbreviatedDayName(d);
                case DayNameFormat.Shortest: return f.GetShortestDayName(d);
                default: var n = f.GetDayName(d); return n.Substring(0, Math.Min(n.Length, DayNameFormat == DayNameFormat.FirstLetter ? 1 : 2));
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var cell = HitElements(e.Location).OfType<CalendarCellElement>().FirstOrDefault(c => c.Row > 0);
            if (e.Button == MouseButtons.Left && cell != null) Pick(cell.Date);
        }
    }

    public class RadDateTimePickerBehaviorDirector { }

    /// <summary>The drop-down behaviour: a calendar in a popup under the picker.</summary>
    public class RadDateTimePickerCalendar : RadDateTimePickerBehaviorDirector
    {
        readonly RadDateTimePicker picker;
        internal RadDateTimePickerCalendar(RadDateTimePicker picker)
        {
            this.picker = picker;
            Calendar = new RadCalendar();
            PopupControl = new RadDateTimePickerDropDown(Calendar);
            Calendar.DatePicked += (s, e) =>
            {
                PopupControl.Close();
                picker.Value = Calendar.SelectedDate + picker.Value.TimeOfDay;
            };
        }
        public virtual RadDateTimePickerDropDown PopupControl { get; }
        public virtual RadCalendar Calendar { get; }

        internal void ShowPopup()
        {
            Calendar.Culture = picker.DateTimePickerElement.Culture;
            Calendar.Font = picker.Font;
            Calendar.Select(picker.Value);
            PopupControl.Show(picker, new Point(0, picker.Height));
        }
    }

    public class RadPopupControlBase : ToolStripDropDown { }

    public class RadDateTimePickerDropDown : RadPopupControlBase
    {
        internal RadDateTimePickerDropDown(Control content)
        {
            Padding = Padding.Empty;
            Items.Add(new ToolStripControlHost(content) { Margin = Padding.Empty, Padding = Padding.Empty, AutoSize = false, Size = content.Size });
        }
        public virtual SizingMode SizingMode { get; set; }
    }

    public class RadDateTimePickerArrowButtonElement : RadArrowButtonElement
    {
        public virtual BorderPrimitive Border => BorderElement;
        public virtual FillPrimitive Fill => ButtonFillElement;
    }

    /// <summary>
    /// The picker's tree: a border of class "DateTimePickerBorder" and a dock panel holding the arrow
    /// button of class "ArrowButton" and the text box element.
    /// </summary>
    public class RadDateTimePickerElement : LightVisualElement
    {
        readonly RadDateTimePickerCalendar behavior;
        internal RadDateTimePickerElement(RadDateTimePicker picker)
        {
            behavior = new RadDateTimePickerCalendar(picker);
            BackColor = SystemColors.Window;
            Children.Add(new BorderPrimitive { Class = "DateTimePickerBorder", ForeColor = SystemColors.ControlDark });
            var panel = new DockLayoutPanel { Margin = new Padding(1) };
            panel.Children.Add(ArrowButton = new RadDateTimePickerArrowButtonElement { Class = "ArrowButton" });
            panel.Children.Add(TextBoxElement = new RadTextBoxElement());
            Children.Add(panel);
            ArrowButton.Click += (s, e) => picker.Open();
        }
        internal readonly RadDateTimePickerArrowButtonElement ArrowButton;
        public virtual RadDateTimePickerBehaviorDirector GetCurrentBehavior() => behavior;
        public virtual RadTextBoxElement TextBoxElement { get; }
        public virtual CultureInfo Culture { get => G(CultureInfo.CurrentCulture); set => S(value); }
    }

    /// <summary>A date and time in a text box, typed or picked from the drop-down calendar.</summary>
    public class RadDateTimePicker : RadControl
    {
        readonly TextBox box = new TextBox { BorderStyle = BorderStyle.None };
        DateTime value = DateTime.Now, min = new DateTime(1753, 1, 1), max = new DateTime(9998, 12, 31);
        DateTimePickerFormat format = DateTimePickerFormat.Long;
        string customFormat;

        public RadDateTimePicker()
        {
            RootElement = DateTimePickerElement = new RadDateTimePickerElement(this);
            Controls.Add(box);
            box.Leave += (s, e) => Commit();
            box.KeyDown += Box_KeyDown;
            Size = new Size(164, 22);
            ShowValue();
        }
        public virtual RadDateTimePickerElement DateTimePickerElement { get; }
        public event EventHandler ValueChanged;

        public virtual DateTime Value
        {
            get => value;
            set
            {
                var v = value < min ? min : value > max ? max : value;
                if (v == this.value) { ShowValue(); return; }
                this.value = v;
                ShowValue();
                ValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        public virtual DateTime MinDate { get => min; set { min = value; Value = this.value; } }
        public virtual DateTime MaxDate { get => max; set { max = value; Value = this.value; } }
        public virtual DateTimePickerFormat Format { get => format; set { format = value; ShowValue(); } }
        public virtual string CustomFormat { get => customFormat; set { customFormat = value; ShowValue(); } }

        string Pattern =>
            format == DateTimePickerFormat.Short ? "d" : format == DateTimePickerFormat.Time ? "T" :
            format == DateTimePickerFormat.Custom && !string.IsNullOrEmpty(customFormat) ? customFormat : format == DateTimePickerFormat.Custom ? "G" : "D";
        CultureInfo Culture => DateTimePickerElement.Culture;
        void ShowValue() => box.Text = value.ToString(Pattern, Culture);

        /// <summary>Takes the typed text as the value, or shows the old value again if it does not parse.</summary>
        void Commit()
        {
            if (DateTime.TryParseExact(box.Text, Pattern, Culture, DateTimeStyles.AllowWhiteSpaces, out var v) ||
                DateTime.TryParse(box.Text, Culture, DateTimeStyles.AllowWhiteSpaces, out v))
                Value = v;
            else
                ShowValue();
        }
        void Box_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter) { Commit(); e.SuppressKeyPress = true; }
            else if (e.KeyCode == Keys.F4 || e.Alt && e.KeyCode == Keys.Down) { Open(); e.SuppressKeyPress = true; }
        }

        internal void Open()
        {
            Commit();
            ((RadDateTimePickerCalendar)DateTimePickerElement.GetCurrentBehavior()).ShowPopup();
            OnOpened(EventArgs.Empty);
        }
        protected virtual void OnOpened(EventArgs e) { }

        internal override void ArrangeElements()
        {
            base.ArrangeElements();
            var r = DateTimePickerElement.TextBoxElement.Bounds;
            int h = box.PreferredHeight;
            var bounds = new Rectangle(r.X + 2, r.Y + Math.Max(0, (r.Height - h) / 2), Math.Max(0, r.Width - 3), Math.Min(h, r.Height));
            if (box.Bounds != bounds) box.Bounds = bounds;
            var el = DateTimePickerElement;
            var back = el.TextBoxElement.BackColor.IsEmpty ? el.BackColor : el.TextBoxElement.BackColor;
            if (box.BackColor != back) box.BackColor = back;
            if (box.ForeColor != el.ForeColor) box.ForeColor = el.ForeColor;
            if (!Equals(box.Font, el.Font)) box.Font = el.Font;
        }
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            Invalidate();
        }
    }
}
