// Stand-in for the DevExpress WinForms suite (drop-down forms, calendar, their painters): only the
// members the project's files use, written from their callers, drawn and driven on plain WinForms.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Popup
{
  /// <summary>
  /// Borderless drop-down under its editor. Escape or leaving it closes it; Enter or picking a value accepts.
  /// OnBeforeShowPopup runs after the form is sized and before it is shown.
  /// </summary>
  public class PopupBaseForm : Form
  {
    readonly PopupBaseEdit ownerEdit;
    PopupBaseFormPainter painter;
    bool closing;
    internal AppearanceObject DropDownAppearance = new AppearanceObject();

    public PopupBaseForm(PopupBaseEdit ownerEdit)
    {
      this.ownerEdit = ownerEdit;
      FormBorderStyle = FormBorderStyle.None; ShowInTaskbar = false; StartPosition = FormStartPosition.Manual; KeyPreview = true;
      SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
    }

    public virtual PopupBaseEdit OwnerEdit => ownerEdit;
    protected virtual void OnBeforeShowPopup() { }
    protected virtual PopupBaseFormPainter CreatePainter() => new PopupBaseFormPainter();
    internal PopupBaseFormPainter Painter => painter ?? (painter = CreatePainter());
    internal virtual Size CalcFormSize() => new Size(ownerEdit.Width, 150);

    internal void ShowPopup(AppearanceObject dropDown)
    {
      DropDownAppearance = dropDown;
      BackColor = dropDown.BackOr(SystemColors.Window);
      Font = dropDown.FontOr(ownerEdit.Font);
      var size = CalcFormSize(); var min = ownerEdit.Properties.PopupFormMinSize;
      Size = new Size(Math.Max(size.Width, min.Width), Math.Max(size.Height, min.Height));
      var p = ownerEdit.PointToScreen(new Point(0, ownerEdit.Height));
      var screen = Screen.FromControl(ownerEdit).WorkingArea;
      if (p.Y + Height > screen.Bottom) p.Y = ownerEdit.PointToScreen(Point.Empty).Y - Height;
      if (p.X + Width > screen.Right) p.X = Math.Max(screen.Left, screen.Right - Width);
      Location = p;
      PreparePopup();
      OnBeforeShowPopup();
      Show(ownerEdit.FindForm());
    }

    internal virtual void AcceptValue() { }
    internal virtual void PreparePopup() { }

    internal void ClosePopup(bool accept)
    {
      if (closing) return;
      closing = true;
      if (accept) AcceptValue();
      Hide();
      ownerEdit.OnPopupClosed(this);
      Close();
    }

    protected override void OnDeactivate(EventArgs e) { base.OnDeactivate(e); ClosePopup(false); }
    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Escape) ClosePopup(false);
      else if (e.KeyCode == Keys.Enter) ClosePopup(true);
      base.OnKeyDown(e);
    }
    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);
      e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1);
    }
  }

  public class PopupBaseSizeableForm : PopupBaseForm
  {
    public PopupBaseSizeableForm(PopupBaseEdit ownerEdit) : base(ownerEdit) { }
  }

  /// <summary>Drop-down of a combo box: a list box (made by CreateListBox) over the combo's items.</summary>
  public class PopupListBoxForm : PopupBaseSizeableForm
  {
    readonly PopupListBox listBox;
    public PopupListBoxForm(ComboBoxEdit ownerEdit) : base(ownerEdit)
    {
      listBox = CreateListBox();
      listBox.Dock = DockStyle.Fill;
      listBox.ItemClick += (s, e) => ClosePopup(true);
      Controls.Add(listBox);
    }
    public new virtual ComboBoxEdit OwnerEdit => (ComboBoxEdit)base.OwnerEdit;
    protected virtual PopupListBox CreateListBox() => new PopupListBox(this);
    public virtual PopupListBox ListBox => listBox;
    internal override Size CalcFormSize()
    {
      int rows = Math.Max(1, Math.Min(OwnerEdit.Properties.DropDownRows, OwnerEdit.Properties.Items.Count));
      return new Size(OwnerEdit.Width, rows * listBox.ItemHeight + 2);
    }
    internal override void PreparePopup()
    {
      if (listBox.StyleController == null) listBox.Appearance.Assign(DropDownAppearance);
      listBox.SetItems(OwnerEdit.Properties.Items);
      listBox.SelectedIndex = OwnerEdit.SelectedIndex;
    }
    internal override void AcceptValue() { if (listBox.SelectedIndex >= 0) OwnerEdit.SelectedIndex = listBox.SelectedIndex; }
  }

  /// <summary>List inside a combo box drop-down; its items raise the combo box's DrawItem.</summary>
  public class PopupListBox : ListBoxControl
  {
    readonly PopupListBoxForm ownerForm;
    public PopupListBox(PopupListBoxForm ownerForm) { this.ownerForm = ownerForm; BorderStyle = BorderStyles.NoBorder; }
    internal override string GetItemText(int i) => ownerForm.OwnerEdit.Properties.GetDisplayText(ItemList[i]);
    internal override void RaiseDrawItem(ListBoxDrawItemEventArgs e) { base.RaiseDrawItem(e); ownerForm.OwnerEdit.RaiseDrawItem(e); }
  }

  /// <summary>
  /// Drop-down of a lookup: a header of columns and one row per data-source row, painted by the form's painter,
  /// scrolled by the bar in the field scrollBar through ScrollBar_Scroll.
  /// </summary>
  public class PopupLookUpEditForm : PopupBaseSizeableForm
  {
    VScrollBar scrollBar;
    int topIndex, selectedIndex;

    public PopupLookUpEditForm(LookUpEdit ownerEdit) : base(ownerEdit)
    {
      scrollBar = new VScrollBar();
      scrollBar.Scroll += ScrollBar_Scroll;
      Controls.Add(scrollBar);
      selectedIndex = ownerEdit.ItemIndex;
    }

    public new virtual LookUpEdit OwnerEdit => (LookUpEdit)base.OwnerEdit;
    protected virtual RepositoryItemLookUpEdit Properties => OwnerEdit.Properties;
    protected override PopupBaseFormPainter CreatePainter() => new PopupLookUpFormPainter();

    void ScrollBar_Scroll(object sender, ScrollEventArgs e) { topIndex = e.NewValue; Invalidate(); }

    int RowHeight => Font.Height + 4;
    int HeaderHeight => Properties.ShowHeader ? Font.Height + 6 : 0;
    int VisibleRows => Math.Max(1, (ClientSize.Height - HeaderHeight - 2) / RowHeight);

    List<LookUpColumnInfo> ViewColumns
    {
      get
      {
        var cols = new List<LookUpColumnInfo>();
        foreach (LookUpColumnInfo c in Properties.Columns) cols.Add(c);
        if (cols.Count == 0) cols.Add(new LookUpColumnInfo(Properties.DisplayMember));
        return cols;
      }
    }

    internal override Size CalcFormSize()
    {
      var rows = Properties.Rows; var cols = ViewColumns;
      int width = 0;
      using (var g = CreateGraphics())
        foreach (var c in cols)
        {
          c.Width = (int)g.MeasureString(c.FieldName, Font).Width + 8;
          foreach (var r in rows) c.Width = Math.Max(c.Width, (int)g.MeasureString(Properties.GetText(r, c.FieldName), Font).Width + 8);
          width += c.Width;
        }
      int n = Math.Max(1, Math.Min(Properties.DropDownRows, rows.Count));
      return new Size(Math.Max(OwnerEdit.Width, width + (rows.Count > n ? scrollBar.Width : 0) + 2), HeaderHeight + n * RowHeight + 2);
    }

    protected override void OnLayout(LayoutEventArgs e)
    {
      base.OnLayout(e);
      int count = Properties.Rows.Count;
      scrollBar.Bounds = new Rectangle(ClientSize.Width - scrollBar.Width - 1, 1, scrollBar.Width, ClientSize.Height - 2);
      scrollBar.Visible = count > VisibleRows;
      scrollBar.SetRange(0, count - 1, VisibleRows, topIndex);
    }

    PopupLookUpEditFormViewInfo CalcViewInfo()
    {
      var vi = new PopupLookUpEditFormViewInfo { SelectedIndex = selectedIndex, Bounds = ClientRectangle };
      var cols = ViewColumns; var rows = Properties.Rows;
      int right = ClientSize.Width - 1 - (scrollBar.Visible ? scrollBar.Width : 0), x = 1, total = 0;
      foreach (var c in cols) total += Math.Max(1, c.Width);
      foreach (var c in cols)
      {
        int w = total == 0 ? right - 1 : (right - 1) * Math.Max(1, c.Width) / total;
        vi.Headers.Add(new LookUpColumnHeaderObjectInfoArgs
        {
          Bounds = new Rectangle(x, 1, w, HeaderHeight), Caption = c.FieldName,
          Alignment = c.Alignment == HorzAlignment.Far ? StringAlignment.Far : c.Alignment == HorzAlignment.Center ? StringAlignment.Center : StringAlignment.Near
        });
        x += w;
      }
      for (int i = topIndex; i < rows.Count && i < topIndex + VisibleRows + 1; i++)
      {
        var texts = new string[cols.Count];
        for (int c = 0; c < cols.Count; c++) texts[c] = Properties.GetText(rows[i], cols[c].FieldName);
        vi.Rows.Add(new LookUpRowInfo { RowIndex = i, RecordStrings = texts, Bounds = new Rectangle(1, 1 + HeaderHeight + (i - topIndex) * RowHeight, right - 1, RowHeight) });
      }
      vi.ShowHeader = Properties.ShowHeader;
      vi.Appearance = DropDownAppearance;
      return vi;
    }

    int RowAt(Point p) { int i = topIndex + (p.Y - 1 - HeaderHeight) / RowHeight; return p.Y > HeaderHeight && i < Properties.Rows.Count ? i : -1; }
    void Select(int i)
    {
      int n = Properties.Rows.Count;
      selectedIndex = Math.Max(0, Math.Min(n - 1, i));
      if (selectedIndex < topIndex) topIndex = selectedIndex; else if (selectedIndex >= topIndex + VisibleRows) topIndex = selectedIndex - VisibleRows + 1;
      scrollBar.SetRange(0, n - 1, VisibleRows, topIndex);
      Invalidate();
    }

    protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); int i = RowAt(e.Location); if (i >= 0 && i != selectedIndex) { selectedIndex = i; Invalidate(); } }
    protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); int i = RowAt(e.Location); if (i >= 0) { selectedIndex = i; ClosePopup(true); } }
    protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); topIndex = Math.Max(0, Math.Min(Properties.Rows.Count - VisibleRows, topIndex - Math.Sign(e.Delta) * 3)); scrollBar.Value = topIndex; Invalidate(); }
    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) Select(selectedIndex + (e.KeyCode == Keys.Up ? -1 : 1));
      base.OnKeyDown(e);
    }
    internal override void AcceptValue() { if (selectedIndex >= 0) OwnerEdit.ItemIndex = selectedIndex; }

    protected override void OnPaint(PaintEventArgs e)
    {
      var cache = new GraphicsCache(e.Graphics);
      Painter.DrawObject(new PopupFormGraphicsInfoArgs { Cache = cache, Bounds = ClientRectangle, ViewInfo = CalcViewInfo() });
      base.OnPaint(e);
    }
  }

  /// <summary>Drop-down that hosts the editor's PopupControl.</summary>
  public class PopupContainerForm : PopupBaseSizeableForm
  {
    public PopupContainerForm(PopupContainerEdit ownerEdit) : base(ownerEdit) { }
    public new virtual PopupContainerEdit OwnerEdit => (PopupContainerEdit)base.OwnerEdit;
    internal PopupContainerControl Content => OwnerEdit.Properties.PopupControl;
    internal override Size CalcFormSize() => new Size(Math.Max(OwnerEdit.Width, Content.Width + 2), Content.Height + 2 + ExtraHeight);
    internal virtual int ExtraHeight => 0;
    internal override void PreparePopup()
    {
      Content.Parent = this;
      Content.Bounds = new Rectangle(1, 1, ClientSize.Width - 2, ClientSize.Height - 2 - ExtraHeight);
      Content.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      Content.Visible = true;
    }
    protected override void OnFormClosed(FormClosedEventArgs e) { Content.Visible = false; Content.Parent = null; base.OnFormClosed(e); }
  }

  /// <summary>Drop-down of a date editor: a calendar (made by CreateCalendar); committing a day sets the edit value.</summary>
  public class PopupDateEditForm : PopupBaseForm
  {
    public PopupDateEditForm(DateEdit ownerEdit) : base(ownerEdit)
    {
      Calendar = CreateCalendar();
      Calendar.Commit += OnDateTimeCommit;
      Controls.Add(Calendar);
    }
    public new DateEdit OwnerEdit => (DateEdit)base.OwnerEdit;
    protected DateEditCalendar Calendar { get; }
    protected virtual DateEditCalendar CreateCalendar() => OwnerEdit.Properties.VistaMode
      ? new VistaDateEditCalendar(OwnerEdit.Properties, OwnerEdit.EditValue) : new DateEditCalendar(OwnerEdit.Properties, OwnerEdit.EditValue);
    protected virtual void OnDateTimeCommit(object value, bool cancel)
    {
      if (!cancel) OwnerEdit.EditValue = value;
      ClosePopup(false);
    }
    internal override Size CalcFormSize() => new Size(Calendar.Width + 2, Calendar.Height + 2);
    internal override void PreparePopup() => Calendar.Location = new Point(1, 1);
  }

  public class PopupBaseFormViewInfo : ObjectInfoArgs { }
  public class PopupBaseSizeableFormViewInfo : PopupBaseFormViewInfo { }

  public class PopupLookUpEditFormViewInfo : PopupBaseSizeableFormViewInfo
  {
    public int AutoSearchHeaderIndex { get; internal set; } = -1;
    public StringFormat CellFormat { get; } = new StringFormat { LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap, Trimming = StringTrimming.EllipsisCharacter };
    public ArrayList Headers { get; } = new ArrayList();
    public string SearchText { get; internal set; } = "";
    public int SelectedIndex { get; internal set; }
    internal List<LookUpRowInfo> Rows = new List<LookUpRowInfo>();
    internal bool ShowHeader;
    internal AppearanceObject Appearance;
  }

  public class PopupFormGraphicsInfoArgs : ObjectInfoArgs { internal PopupBaseFormViewInfo ViewInfo; }

  public class LookUpRowInfo
  {
    public Rectangle Bounds { get; internal set; }
    public string[] RecordStrings { get; internal set; }
    public int RowIndex { get; internal set; }
  }

  public class LookUpColumnHeaderObjectInfoArgs : ObjectInfoArgs
  {
    public StringAlignment Alignment { get; internal set; }
    internal string Caption;
  }

  public class PopupBaseFormPainter : ObjectPainter { }
  public class PopupBaseSizeableFormPainter : PopupBaseFormPainter { }

  /// <summary>Paints the lookup drop-down: header, then each row through DrawRow.</summary>
  public class PopupLookUpFormPainter : PopupBaseSizeableFormPainter
  {
    public override void DrawObject(ObjectInfoArgs e)
    {
      var info = (PopupFormGraphicsInfoArgs)e;
      var vi = (PopupLookUpEditFormViewInfo)info.ViewInfo;
      if (vi.ShowHeader)
        foreach (LookUpColumnHeaderObjectInfoArgs h in vi.Headers)
        {
          info.Graphics.FillRectangle(SystemBrushes.Control, h.Bounds);
          ControlPaint.DrawBorder3D(info.Graphics, h.Bounds, Border3DStyle.Etched, Border3DSide.Bottom | Border3DSide.Right);
          vi.CellFormat.Alignment = h.Alignment;
          info.Graphics.DrawString(h.Caption, vi.Appearance.FontOr(Control.DefaultFont), SystemBrushes.ControlText, Rectangle.Inflate(h.Bounds, -2, 0), vi.CellFormat);
        }
      foreach (var row in vi.Rows) DrawRow(info, row, vi);
    }

    protected virtual void DrawRow(PopupFormGraphicsInfoArgs info, LookUpRowInfo row, PopupLookUpEditFormViewInfo vi)
    {
      bool selected = row.RowIndex == vi.SelectedIndex;
      var fore = selected ? SystemColors.HighlightText : vi.Appearance.ForeOr(SystemColors.WindowText);
      if (selected) info.Graphics.FillRectangle(SystemBrushes.Highlight, row.Bounds);
      using (var b = new SolidBrush(fore))
        for (int i = 0; i < vi.Headers.Count && i < row.RecordStrings.Length; i++)
        {
          var h = (LookUpColumnHeaderObjectInfoArgs)vi.Headers[i];
          vi.CellFormat.Alignment = h.Alignment;
          info.Cache.DrawString(row.RecordStrings[i], vi.Appearance.FontOr(Control.DefaultFont), b, new Rectangle(h.Bounds.Left + 2, row.Bounds.Top, h.Bounds.Width - 4, row.Bounds.Height), vi.CellFormat);
        }
    }

    /// <summary>Draws a skin highlight bar; this stand-in has no skins, so it draws nothing and says so.</summary>
    protected virtual bool DrawHighlightedBar(PopupFormGraphicsInfoArgs info, LookUpRowInfo row, PopupLookUpEditFormViewInfo vi) => false;
  }
}

namespace DevExpress.XtraEditors.Controls
{
  public class DateEditCalendarBase : Control
  {
    public DateEditCalendarBase() { SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true); }
  }

  /// <summary>
  /// Month calendar: a header with arrows, day names and 6x7 day cells laid out by the info args (CreateInfoArgs)
  /// and drawn by the painter (CreatePainter). Clicking a day or Today commits it.
  /// </summary>
  public class DateEditCalendar : DateEditCalendarBase
  {
    DateEditPainter painter; DateEditInfoArgs infoArgs;
    internal DateTime Selection { get; set; }
    internal DateTime Month { get; set; }
    internal DateTime? HotDate { get; set; }
    internal event Action<object, bool> Commit;
    readonly SimpleButton clearButton;

    public DateEditCalendar(RepositoryItemDateEdit item, object editDate)
    {
      Properties = item;
      Selection = editDate is DateTime d ? d : DateTime.Today;
      Month = new DateTime(Selection.Year, Selection.Month, 1);
      CalendarAppearanceCore.BackColor = SystemColors.Window;
      HeaderAppearanceCore.BackColor = SystemColors.Control;
      TodayButton = new SimpleButton { Text = Localizer.Active.GetLocalizedString(StringId.DateEditToday) };
      TodayButton.Click += (s, e) => OnTodayButtonClick(s, e);
      Controls.Add(TodayButton);
      if (item.ShowClear)
      {
        clearButton = new SimpleButton { Text = Localizer.Active.GetLocalizedString(StringId.DateEditClear) };
        clearButton.Click += (s, e) => OnDateTimeCommit(null, false);
        Controls.Add(clearButton);
      }
      Size = new Size(7 * CellWidth + 8, 26 + 18 + 6 * CellHeight + 34);
    }

    internal const int CellWidth = 28, CellHeight = 20;
    public virtual RepositoryItemDateEdit Properties { get; }
    protected virtual AppearanceObject CalendarAppearanceCore { get; } = new AppearanceObject();
    protected virtual AppearanceObject HeaderAppearanceCore { get; } = new AppearanceObject();
    protected virtual SimpleButton TodayButton { get; }
    internal AppearanceObject CalendarApp => CalendarAppearanceCore;
    internal AppearanceObject HeaderApp => HeaderAppearanceCore;

    protected virtual void OnTodayButtonClick(object sender, EventArgs e)
    {
      SetSelection(DateTime.Today);
      OnDateTimeCommit(DateTime.Today, false);
    }
    protected virtual void SetSelection(DateTime date)
    {
      Selection = date; Month = new DateTime(date.Year, date.Month, 1);
      Invalidate();
    }
    protected virtual void OnDateTimeCommit(object value, bool cancel) => Commit?.Invoke(value, cancel);
    protected virtual DateEditPainter CreatePainter() => new DateEditPainter(this);
    protected virtual DateEditInfoArgs CreateInfoArgs() => new DateEditInfoArgs(this);
    internal DateEditInfoArgs Info => infoArgs ?? (infoArgs = CreateInfoArgs());

    protected override void OnLayout(LayoutEventArgs e)
    {
      base.OnLayout(e);
      int y = Height - 30;
      if (clearButton == null) TodayButton.Bounds = new Rectangle((Width - 80) / 2, y, 80, 24);
      else { TodayButton.Bounds = new Rectangle(Width / 2 - 84, y, 80, 24); clearButton.Bounds = new Rectangle(Width / 2 + 4, y, 80, 24); }
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      var info = Info;
      info.Cache = new GraphicsCache(e.Graphics);
      info.Bounds = ClientRectangle;
      info.Calc();
      (painter ?? (painter = CreatePainter())).DrawObject(info);
    }

    DateTime? DateAt(Point p) { foreach (var c in Info.Cells) if (c.Bounds.Contains(p)) return c.Date; return null; }
    protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); var d = DateAt(e.Location); if (d != HotDate) { HotDate = d; Invalidate(); } }
    protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); HotDate = null; Invalidate(); }
    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e);
      if (Info.PrevRect.Contains(e.Location)) { Month = Month.AddMonths(-1); Invalidate(); return; }
      if (Info.NextRect.Contains(e.Location)) { Month = Month.AddMonths(1); Invalidate(); return; }
      var d = DateAt(e.Location);
      if (d.HasValue) { SetSelection(d.Value.Add(Selection.TimeOfDay)); OnDateTimeCommit(Selection, false); }
    }
  }

  public class VistaDateEditCalendar : DateEditCalendar
  {
    public VistaDateEditCalendar(RepositoryItemDateEdit item, object editDate) : base(item, editDate) { }
    protected override DateEditPainter CreatePainter() => new VistaDateEditPainter(this);
    protected override DateEditInfoArgs CreateInfoArgs() => new VistaDateEditInfoArgs(this);
  }
}

namespace DevExpress.XtraEditors.Calendar
{
  public class CalendarObjectInfoArgs : ObjectInfoArgs { }

  public class DayNumberCellInfo
  {
    public AppearanceObject Appearance { get; internal set; } = new AppearanceObject();
    public Rectangle Bounds { get; set; }
    public GraphicsCache Cache { get; internal set; }
    public DateTime Date { get; internal set; }
    public Graphics Graphics => Cache?.Graphics;
    public bool IsHot { get; internal set; }
    public bool Selected { get; set; }
    public string Text { get; set; }
    public Rectangle TextBounds { get; set; }
    public bool Today { get; set; }
    internal bool OtherMonth;
  }

  public class CustomDrawDayNumberCellEventArgs : EventArgs
  {
    internal CustomDrawDayNumberCellEventArgs(DayNumberCellInfo cell) { Date = cell.Date; Highlighted = cell.IsHot; Selected = cell.Selected; Style = cell.Appearance; }
    public DateTime Date { get; }
    public bool Highlighted { get; }
    public bool Selected { get; }
    public AppearanceObject Style { get; }
  }
  public delegate void CustomDrawDayNumberCellEventHandler(object sender, CustomDrawDayNumberCellEventArgs e);
}

namespace DevExpress.XtraEditors.Drawing
{
  public class BaseControlPainter { }
  public class BaseEditPainter : BaseControlPainter { }
  public class TextEditPainter : BaseEditPainter { }
  public class ButtonEditPainter : TextEditPainter { }
  public class CalendarPainter : ObjectPainter { }

  /// <summary>Layout of a calendar month: header, arrows, day names and the 42 day cells.</summary>
  public class DateEditInfoArgs : CalendarObjectInfoArgs
  {
    public DateEditInfoArgs(DateEditCalendarBase calendar) { Calendar = calendar; }
    protected DateEditCalendarBase Calendar { get; }
    DateEditCalendar Cal => (DateEditCalendar)Calendar;
    internal List<DayNumberCellInfo> Cells = new List<DayNumberCellInfo>();
    internal Rectangle HeaderRect, PrevRect, NextRect, DayNamesRect;

    internal void Calc()
    {
      var b = Bounds;
      HeaderRect = new Rectangle(b.X, b.Y, b.Width, 26);
      PrevRect = new Rectangle(b.X + 4, b.Y + 3, 20, 20);
      NextRect = new Rectangle(b.Right - 24, b.Y + 3, 20, 20);
      DayNamesRect = new Rectangle(b.X + 4, HeaderRect.Bottom, 7 * DateEditCalendar.CellWidth, 18);
      CalcDayNumberCells();
    }

    protected virtual void CalcDayNumberCells()
    {
      Cells.Clear();
      var cal = Cal;
      int shift = ((int)cal.Month.DayOfWeek - (int)CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek + 7) % 7;
      var first = cal.Month.AddDays(-shift);
      for (int i = 0; i < 42; i++)
      {
        var date = first.AddDays(i);
        var r = new Rectangle(DayNamesRect.X + i % 7 * DateEditCalendar.CellWidth, DayNamesRect.Bottom + i / 7 * DateEditCalendar.CellHeight, DateEditCalendar.CellWidth, DateEditCalendar.CellHeight);
        var cell = new DayNumberCellInfo
        {
          Date = date, Text = date.Day.ToString(CultureInfo.CurrentCulture), Bounds = r, TextBounds = r, OtherMonth = date.Month != cal.Month.Month,
          Selected = date == cal.Selection.Date, IsHot = date == cal.HotDate, Today = date == DateTime.Today
        };
        UpdateCellAppearance(cell);
        Cells.Add(cell);
      }
    }

    protected virtual void UpdateCellAppearance(DayNumberCellInfo cell)
    {
      var a = new AppearanceObject();
      a.Assign(Cal.CalendarApp);
      a.TextOptions.HAlignment = HorzAlignment.Center;
      if (cell.OtherMonth) a.ForeColor = SystemColors.GrayText;
      if (cell.IsHot) a.BackColor = ControlPaint.LightLight(SystemColors.Highlight);
      if (cell.Selected) { a.BackColor = SystemColors.Highlight; a.ForeColor = SystemColors.HighlightText; }
      cell.Appearance = a;
    }
  }

  public class VistaDateEditInfoArgs : DateEditInfoArgs
  {
    public VistaDateEditInfoArgs(DateEditCalendarBase calendar) : base(calendar) { }
  }

  /// <summary>Paints a calendar month; each day cell raises the item's custom-draw event first.</summary>
  public class DateEditPainter : CalendarPainter
  {
    public DateEditPainter(DateEditCalendarBase calendar) { Calendar = calendar; }
    protected DateEditCalendarBase Calendar { get; }

    public override void DrawObject(ObjectInfoArgs e)
    {
      var info = (DateEditInfoArgs)e;
      var cal = (DateEditCalendar)Calendar;
      var g = info.Graphics;
      using (var b = new SolidBrush(cal.CalendarApp.BackOr(SystemColors.Window))) g.FillRectangle(b, info.Bounds);
      var header = cal.HeaderApp;
      using (var b = new SolidBrush(header.BackOr(SystemColors.Control))) g.FillRectangle(b, info.HeaderRect);
      var fore = header.ForeOr(SystemColors.ControlText);
      Draw.Arrow(g, info.PrevRect, ScrollButton.Left, fore);
      Draw.Arrow(g, info.NextRect, ScrollButton.Right, fore);
      using (var b = new SolidBrush(fore)) using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
      {
        g.DrawString(cal.Month.ToString("MMMM yyyy", CultureInfo.CurrentCulture), header.FontOr(cal.Font), b, info.HeaderRect, sf);
        var names = CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames;
        int firstDay = (int)CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek;
        for (int i = 0; i < 7; i++)
          g.DrawString(names[(firstDay + i) % 7], cal.Font, SystemBrushes.GrayText, new Rectangle(info.DayNamesRect.X + i * DateEditCalendar.CellWidth, info.DayNamesRect.Y, DateEditCalendar.CellWidth, info.DayNamesRect.Height), sf);
      }
      DrawMonthNumbers(info);
    }

    protected virtual void DrawMonthNumbers(CalendarObjectInfoArgs info)
    {
      foreach (var cell in ((DateEditInfoArgs)info).Cells) { cell.Cache = info.Cache; DrawDayCell(info, cell); }
    }

    protected virtual void DrawDayCell(CalendarObjectInfoArgs info, DayNumberCellInfo cell)
    {
      ((DateEditCalendar)Calendar).Properties.CustomDrawDayNumberCell(new CustomDrawDayNumberCellEventArgs(cell));
      cell.Appearance.DrawBackground(cell.Cache, cell.Bounds);
      using (var b = new SolidBrush(cell.Appearance.ForeOr(SystemColors.WindowText))) DrawDayCellText(cell, b);
      if (cell.Today) DrawTodayFrame(info, cell.Bounds);
    }

    public virtual void DrawDayCellText(DayNumberCellInfo cell, Brush brush)
    {
      using (var sf = cell.Appearance.GetStringFormat()) cell.Graphics.DrawString(cell.Text, cell.Appearance.Font, brush, cell.TextBounds, sf);
    }

    protected virtual void DrawTodayFrame(CalendarObjectInfoArgs info, Rectangle bounds) => info.Cache.DrawRectangle(SystemPens.Highlight, bounds);
  }

  public class VistaDateEditPainter : DateEditPainter
  {
    public VistaDateEditPainter(DateEditCalendarBase calendar) : base(calendar) { }
  }
}
