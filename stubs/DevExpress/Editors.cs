// Stand-in for the DevExpress WinForms suite (editors, buttons, labels, panels, forms): only the
// members the project's files use, written from their callers, drawn and driven on plain WinForms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Popup;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;

namespace DevExpress.XtraEditors
{
  public interface IStyleController { }

  /// <summary>Shared appearances for the editors and controls that name it as their StyleController.</summary>
  public class StyleController : Component, IStyleController
  {
    internal event EventHandler Changed;
    public StyleController()
    {
      foreach (var a in new[] { Appearance, AppearanceDisabled, AppearanceDropDown, AppearanceReadOnly })
        a.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
    }
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
    public virtual AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
    public virtual AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
  }

  internal static class Draw
  {
    internal static void Border(Graphics g, Rectangle r, BorderStyles style, Color color)
    {
      if (style == BorderStyles.NoBorder || r.Width <= 0 || r.Height <= 0) return;
      if (style == BorderStyles.Style3D) { ControlPaint.DrawBorder3D(g, r, Border3DStyle.Sunken); return; }
      using (var p = new Pen(color.IsEmpty ? SystemColors.ControlDark : color)) g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1);
    }
    internal static int BorderWidth(BorderStyles style) => style == BorderStyles.NoBorder ? 0 : style == BorderStyles.Style3D ? 2 : 1;

    internal static void Arrow(Graphics g, Rectangle r, ScrollButton dir, Color color)
    {
      int cx = r.X + r.Width / 2, cy = r.Y + r.Height / 2, s = Math.Max(2, Math.Min(r.Width, r.Height) / 4);
      Point[] p;
      switch (dir)
      {
        case ScrollButton.Up: p = new[] { new Point(cx - s, cy + s / 2), new Point(cx + s + 1, cy + s / 2), new Point(cx, cy - s / 2 - 1) }; break;
        case ScrollButton.Down: p = new[] { new Point(cx - s, cy - s / 2), new Point(cx + s + 1, cy - s / 2), new Point(cx, cy + s / 2 + 1) }; break;
        case ScrollButton.Left: p = new[] { new Point(cx + s / 2, cy - s), new Point(cx + s / 2, cy + s + 1), new Point(cx - s / 2 - 1, cy) }; break;
        default: p = new[] { new Point(cx - s / 2, cy - s), new Point(cx - s / 2, cy + s + 1), new Point(cx + s / 2 + 1, cy) }; break;
      }
      using (var b = new SolidBrush(color)) g.FillPolygon(b, p);
    }

    internal static void Button(Graphics g, Rectangle r, AppearanceObject a, bool pressed, bool hot, LookAndFeelStyle style)
    {
      var back = a.BackOr(SystemColors.Control);
      if (hot && !pressed) back = ControlPaint.Light(back, 0.3f);
      if (pressed) back = ControlPaint.Dark(back, 0.05f);
      using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
      if (style == LookAndFeelStyle.Style3D) ControlPaint.DrawBorder3D(g, r, pressed ? Border3DStyle.Sunken : Border3DStyle.Raised);
      else using (var p = new Pen(a.Options.UseBorderColor && !a.BorderColor.IsEmpty ? a.BorderColor : SystemColors.ControlDark)) g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1);
    }

    /// <summary>Copies the used values of an appearance onto a plain control.</summary>
    internal static void ApplyTo(Control c, AppearanceObject a)
    {
      if (a.Options.UseBackColor) { try { c.BackColor = a.BackColor; } catch (ArgumentException) { c.BackColor = Color.FromArgb(255, a.BackColor); } }
      if (a.Options.UseForeColor) c.ForeColor = a.ForeColor;
      if (a.Options.UseFont) c.Font = a.Font;
    }
  }

  /// <summary>Base of the suite's controls: look and feel, style controller and border.</summary>
  public class BaseControl : Control, ISupportLookAndFeel
  {
    IStyleController controller; BorderStyles border;
    public BaseControl()
    {
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
    }
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public virtual IStyleController StyleController
    {
      get => controller;
      set
      {
        if (controller is StyleController o) o.Changed -= ControllerChanged;
        controller = value;
        if (value is StyleController n) n.Changed += ControllerChanged;
        OnPropertiesChanged();
      }
    }
    void ControllerChanged(object sender, EventArgs e) => OnPropertiesChanged();
    public virtual BorderStyles BorderStyle { get => border; set { border = value; OnPropertiesChanged(); } }
    internal StyleController Controller => controller as StyleController;
    internal virtual void OnPropertiesChanged() => Invalidate();
  }

  public class BaseStyleControl : BaseControl
  {
    public BaseStyleControl() { Appearance.Changed += (s, e) => OnPropertiesChanged(); }
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    internal AppearanceObject ViewAppearance => AppearanceObject.Combine(Appearance, Controller?.Appearance);
    internal Font ViewFont => ViewAppearance.FontOr(Font);
  }

  /// <summary>
  /// Base editor. Its Properties is an instance of the repository item registered under EditorTypeName
  /// (or under the stand-in type's own name); EditValue changes raise EditValueChanging, then EditValueChanged.
  /// </summary>
  public class BaseEdit : BaseControl
  {
    readonly RepositoryItem properties;
    object editValue;

    public BaseEdit()
    {
      var reg = EditorRegistrationInfo.Default.Editors;
      var info = reg[EditorTypeName] ?? reg[EditorRegistrationInfo.OwnType(GetType()).Name];
      properties = (RepositoryItem)Activator.CreateInstance(info.RepositoryType);
      properties.PropertiesChanged += (s, e) => OnPropertiesChanged();
      SetStyle(ControlStyles.Selectable, true);
    }

    protected override Size DefaultSize => new Size(100, 20);
    public virtual RepositoryItem Properties => properties;
    public virtual string EditorTypeName => EditorRegistrationInfo.OwnType(GetType()).Name;
    public event EventHandler EditValueChanged;
    public event ChangingEventHandler EditValueChanging;

    public virtual object EditValue
    {
      get => editValue;
      set
      {
        if (Equals(editValue, value)) return;
        var e = new ChangingEventArgs(value);
        EditValueChanging?.Invoke(this, e);
        if (e.Cancel) { OnEditValueSet(); return; }
        editValue = e.NewValue;
        OnEditValueSet();
        OnEditValueChanged();
      }
    }

    protected virtual void OnEditValueChanged() => EditValueChanged?.Invoke(this, EventArgs.Empty);
    internal virtual void OnEditValueSet() { OnTextChanged(EventArgs.Empty); Invalidate(); }
    internal virtual object ParseText(string text) => text;
    internal string DisplayText => Properties.GetDisplayText(EditValue);

    public override string Text { get => DisplayText; set => EditValue = ParseText(value); }

    public virtual BaseEditViewInfo GetViewInfo()
    {
      var reg = EditorRegistrationInfo.Default.Editors;
      var info = reg[EditorTypeName] ?? reg[EditorRegistrationInfo.OwnType(GetType()).Name];
      var vi = (BaseEditViewInfo)Activator.CreateInstance(info?.ViewInfoType ?? typeof(BaseEditViewInfo));
      vi.Owner = this;
      return vi;
    }

    internal BorderStyles ViewBorderStyle => Properties.BorderStyle != BorderStyles.Default ? Properties.BorderStyle
      : BorderStyle != BorderStyles.Default ? BorderStyle : LookAndFeel.ActiveStyle == LookAndFeelStyle.Style3D ? BorderStyles.Style3D : BorderStyles.Simple;
    internal int BorderWidth => Draw.BorderWidth(ViewBorderStyle);
    internal Rectangle ClientRect { get { var r = ClientRectangle; r.Inflate(-BorderWidth, -BorderWidth); return r; } }

    /// <summary>The appearance in effect: state appearance, then the item's, then the style controller's.</summary>
    internal AppearanceObject ViewAppearance
    {
      get
      {
        var c = Controller; var p = Properties;
        var list = new List<AppearanceObject>();
        if (!Enabled) { list.Add(p.AppearanceDisabled); list.Add(c?.AppearanceDisabled); }
        else if (p.ReadOnly) { list.Add(p.AppearanceReadOnly); list.Add(c?.AppearanceReadOnly); }
        list.Add(p.Appearance); list.Add(c?.Appearance);
        return AppearanceObject.Combine(list.ToArray());
      }
    }
    internal Color ViewBackColor => ViewAppearance.BackOr(Enabled ? SystemColors.Window : BackgroundPaintHelper.DefaultDisabledColor);
    internal Font ViewFont => ViewAppearance.FontOr(Font);

    protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); OnPropertiesChanged(); }

    protected override void OnPaint(PaintEventArgs e)
    {
      var a = ViewAppearance;
      using (var b = new SolidBrush(ViewBackColor)) e.Graphics.FillRectangle(b, ClientRectangle);
      Draw.Border(e.Graphics, ClientRectangle, ViewBorderStyle, a.BorderColor);
      PaintContent(e.Graphics, a);
    }
    internal virtual void PaintContent(Graphics g, AppearanceObject a) { }
  }

  /// <summary>Single-line text editor on an inner TextBox.</summary>
  public class TextEdit : BaseEdit
  {
    internal readonly TextBox MaskBox = new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.None };
    bool fromMask, updating;

    public TextEdit()
    {
      Controls.Add(MaskBox);
      MaskBox.TextChanged += (s, e) => { if (!updating) OnMaskTextChanged(); };
      MaskBox.KeyDown += (s, e) => OnKeyDown(e);
      MaskBox.Leave += (s, e) => CommitText();
      MaskBox.MouseDown += (s, e) => OnMaskMouseDown(e);
      MaskBox.Click += (s, e) => OnClick(e);
      OnPropertiesChanged();
    }

    public new virtual RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
    internal virtual bool TypedValueIsText => true;
    internal virtual Rectangle ButtonsRect => new Rectangle(ClientRect.Right, ClientRect.Y, 0, ClientRect.Height);
    internal Rectangle MaskBoxRect
    {
      get
      {
        var c = ClientRect; int h = ViewFont.Height;
        var r = new Rectangle(c.X + 2, c.Y + Math.Max(0, (c.Height - h) / 2), Math.Max(0, ButtonsRect.X - c.X - 3), Math.Min(h, c.Height));
        return this is MemoEdit ? new Rectangle(c.X + 2, c.Y + 1, c.Width - 3, c.Height - 2) : r;
      }
    }

    void OnMaskTextChanged()
    {
      if (!TypedValueIsText) return;
      fromMask = true;
      try { EditValue = MaskBox.Text; } finally { fromMask = false; }
    }

    internal void CommitText()
    {
      if (TypedValueIsText || MaskBox.ReadOnly || MaskBox.Text == DisplayText) return;
      EditValue = ParseText(MaskBox.Text);
      UpdateMask();
    }

    internal virtual void OnMaskMouseDown(MouseEventArgs e) => OnMouseDown(e);

    internal override void OnEditValueSet() { if (!fromMask) UpdateMask(); base.OnEditValueSet(); }

    internal void UpdateMask()
    {
      updating = true;
      try { if (MaskBox.Text != DisplayText) MaskBox.Text = DisplayText; } finally { updating = false; }
    }

    internal override void OnPropertiesChanged()
    {
      var a = ViewAppearance;
      MaskBox.BackColor = ViewBackColor;
      MaskBox.ForeColor = a.ForeOr(Enabled ? SystemColors.WindowText : SystemColors.GrayText);
      MaskBox.Font = ViewFont;
      var style = (Properties as RepositoryItemButtonEdit)?.TextEditStyle ?? TextEditStyles.Standard;
      MaskBox.ReadOnly = Properties.ReadOnly || style != TextEditStyles.Standard;
      MaskBox.Visible = style != TextEditStyles.HideTextEditor;
      MaskBox.TextAlign = a.TextOptions.HAlignment == HorzAlignment.Far ? HorizontalAlignment.Right : a.TextOptions.HAlignment == HorzAlignment.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left;
      if (Properties.AutoHeight && !(this is MemoEdit)) Height = PreferredEditHeight;
      UpdateMask();
      PerformLayout();
      base.OnPropertiesChanged();
    }

    internal int PreferredEditHeight => ViewFont.Height + 2 * BorderWidth + 4;

    protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
    {
      if (Properties != null && Properties.AutoHeight && !(this is MemoEdit)) height = PreferredEditHeight;
      base.SetBoundsCore(x, y, width, height, specified);
    }

    protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); MaskBox.Bounds = MaskBoxRect; }
    protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); if (MaskBox.Visible) MaskBox.Focus(); }
    protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); OnPropertiesChanged(); }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Enter) CommitText();
      base.OnKeyDown(e);
    }

    internal override void PaintContent(Graphics g, AppearanceObject a)
    {
      if (MaskBox.Visible) return;
      using (var b = new SolidBrush(a.ForeOr(SystemColors.WindowText))) using (var sf = a.GetStringFormat())
        g.DrawString(DisplayText, ViewFont, b, new Rectangle(ClientRect.X + 2, ClientRect.Y, ButtonsRect.X - ClientRect.X - 2, ClientRect.Height), sf);
    }
  }

  /// <summary>Multi-line text editor.</summary>
  public class MemoEdit : TextEdit
  {
    public MemoEdit() { MaskBox.Multiline = true; MaskBox.WordWrap = true; }
    public new virtual RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
    internal override void OnPropertiesChanged()
    {
      MaskBox.ScrollBars = Properties.ScrollBars;
      MaskBox.TabStop = Properties.AllowFocused;
      base.OnPropertiesChanged();
    }
  }

  /// <summary>Text editor with buttons at its right edge; the default button appears when the item has none.</summary>
  public class ButtonEdit : TextEdit
  {
    internal const int ButtonWidth = 17;
    int pressed = -1, hot = -1;

    public new virtual RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;

    internal List<EditorButton> ViewButtons
    {
      get
      {
        var list = new List<EditorButton>();
        foreach (EditorButton b in Properties.Buttons) if (b.Visible) list.Add(b);
        if (Properties.Buttons.Count == 0) list.Add(new EditorButton(DefaultButtonKind));
        return list;
      }
    }
    internal virtual ButtonPredefines DefaultButtonKind => ButtonPredefines.Ellipsis;
    internal override Rectangle ButtonsRect { get { var c = ClientRect; int w = Math.Min(c.Width, ViewButtons.Count * ButtonWidth); return new Rectangle(c.Right - w, c.Y, w, c.Height); } }
    Rectangle ButtonRect(int i) { var r = ButtonsRect; return new Rectangle(r.X + i * ButtonWidth, r.Y, Math.Min(ButtonWidth, r.Width), r.Height); }
    int ButtonAt(Point p) { var n = ViewButtons.Count; for (int i = 0; i < n; i++) if (ButtonRect(i).Contains(p)) return i; return -1; }

    internal virtual void OnButtonPressed(EditorButton button, Point location) { }

    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e);
      if (e.Button != MouseButtons.Left) return;
      pressed = ButtonAt(e.Location);
      Invalidate();
      if (pressed >= 0 && Enabled) { var buttons = ViewButtons; OnButtonPressed(buttons[pressed], new Point(e.X - ButtonRect(pressed).X, e.Y - ButtonRect(pressed).Y)); }
    }
    protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); pressed = -1; Invalidate(); }
    protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); int h = ButtonAt(e.Location); if (h != hot) { hot = h; Invalidate(); } }
    protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); hot = -1; Invalidate(); }

    internal override void PaintContent(Graphics g, AppearanceObject a)
    {
      base.PaintContent(g, a);
      var buttons = ViewButtons;
      var style = LookAndFeel.ActiveStyle;
      for (int i = 0; i < buttons.Count; i++)
      {
        var r = ButtonRect(i);
        if (r.Width <= 0) continue;
        var kind = buttons[i].Kind;
        var color = Enabled ? SystemColors.ControlText : SystemColors.GrayText;
        if (this is BaseSpinEdit)
        {
          var up = new Rectangle(r.X, r.Y, r.Width, r.Height / 2); var down = new Rectangle(r.X, up.Bottom, r.Width, r.Height - up.Height);
          Draw.Button(g, up, new AppearanceObject(), pressed == i, hot == i, style); Draw.Arrow(g, up, ScrollButton.Up, color);
          Draw.Button(g, down, new AppearanceObject(), pressed == i, hot == i, style); Draw.Arrow(g, down, ScrollButton.Down, color);
          continue;
        }
        Draw.Button(g, r, new AppearanceObject(), pressed == i, hot == i, style);
        switch (kind)
        {
          case ButtonPredefines.Combo: case ButtonPredefines.DropDown: case ButtonPredefines.Down: Draw.Arrow(g, r, ScrollButton.Down, color); break;
          case ButtonPredefines.Up: Draw.Arrow(g, r, ScrollButton.Up, color); break;
          case ButtonPredefines.Left: Draw.Arrow(g, r, ScrollButton.Left, color); break;
          case ButtonPredefines.Right: Draw.Arrow(g, r, ScrollButton.Right, color); break;
          case ButtonPredefines.Glyph: break;
          default:
            var glyph = kind == ButtonPredefines.Ellipsis ? "..." : kind == ButtonPredefines.Plus ? "+" : kind == ButtonPredefines.Minus ? "-" : kind == ButtonPredefines.OK ? "OK" : "x";
            using (var b = new SolidBrush(color)) using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center }) g.DrawString(glyph, Font, b, r, sf);
            break;
        }
      }
    }
  }

  /// <summary>Editor with a drop-down form: the default button or Alt+Down/F4 opens it, picking a value in it closes it.</summary>
  public class PopupBaseEdit : ButtonEdit
  {
    PopupBaseForm popup;
    public new virtual RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)base.Properties;
    internal override ButtonPredefines DefaultButtonKind => ButtonPredefines.Combo;
    internal override bool TypedValueIsText => false;
    public virtual bool IsPopupOpen => popup != null && popup.Visible;

    public virtual void ShowPopup()
    {
      if (IsPopupOpen || Properties.ReadOnly) return;
      popup = CreatePopupForm();
      if (popup == null) return;
      var drop = AppearanceObject.Combine(Properties.AppearanceDropDown, Controller?.AppearanceDropDown);
      popup.ShowPopup(drop);
    }

    public virtual void ClosePopup() => popup?.ClosePopup(true);
    internal Action PopupClosedHook;
    internal virtual void OnPopupClosed(PopupBaseForm form) { if (popup == form) popup = null; if (MaskBox.Visible) MaskBox.Focus(); else Focus(); PopupClosedHook?.Invoke(); }
    protected virtual PopupBaseForm CreatePopupForm() => null;

    internal override void OnButtonPressed(EditorButton button, Point location) { if (IsPopupOpen) ClosePopup(); else ShowPopup(); }
    internal override void OnMaskMouseDown(MouseEventArgs e) { base.OnMaskMouseDown(e); if (MaskBox.ReadOnly && !IsPopupOpen) ShowPopup(); }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (e.KeyCode == Keys.F4 || (e.Alt && e.KeyCode == Keys.Down)) { ShowPopup(); e.Handled = true; }
      base.OnKeyDown(e);
    }
    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e);
      if (e.Button == MouseButtons.Left && !MaskBox.Visible && !ButtonsRect.Contains(e.Location) && !IsPopupOpen) ShowPopup();
    }
  }

  public class PopupBaseAutoSearchEdit : PopupBaseEdit { }

  /// <summary>Combo box over Properties.Items; the edit value is the chosen item.</summary>
  public class ComboBoxEdit : PopupBaseAutoSearchEdit
  {
    int lastIndex = -1;
    public event EventHandler SelectedIndexChanged;
    public event ListBoxDrawItemEventHandler DrawItem;
    internal void RaiseDrawItem(ListBoxDrawItemEventArgs e) => DrawItem?.Invoke(this, e);

    public new virtual RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;
    internal override bool TypedValueIsText => Properties.TextEditStyle == TextEditStyles.Standard;

    public virtual int SelectedIndex
    {
      get => Properties.Items.IndexOf(EditValue);
      set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value] : null;
    }
    public virtual object SelectedItem { get => SelectedIndex >= 0 ? EditValue : null; set => EditValue = value; }

    internal override object ParseText(string text)
    {
      foreach (var i in Properties.Items) if (string.Equals(Properties.GetDisplayText(i), text, StringComparison.CurrentCultureIgnoreCase)) return i;
      return text;
    }

    internal override void OnEditValueSet()
    {
      base.OnEditValueSet();
      int i = SelectedIndex;
      if (i != lastIndex) { lastIndex = i; SelectedIndexChanged?.Invoke(this, EventArgs.Empty); }
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (!e.Alt && (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && Properties.Items.Count > 0 && !Properties.ReadOnly)
      {
        SelectedIndex = Math.Max(0, Math.Min(Properties.Items.Count - 1, SelectedIndex + (e.KeyCode == Keys.Up ? -1 : 1)));
        e.Handled = true;
      }
      base.OnKeyDown(e);
    }

    protected override PopupBaseForm CreatePopupForm() => new PopupListBoxForm(this);
  }

  public class LookUpEditBase : PopupBaseAutoSearchEdit { }

  /// <summary>Lookup: shows the DisplayMember of the data-source row whose ValueMember equals EditValue.</summary>
  public class LookUpEdit : LookUpEditBase
  {
    public new virtual RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;

    public virtual int ItemIndex
    {
      get => Properties.IndexOfValue(EditValue);
      set { var rows = Properties.Rows; EditValue = value >= 0 && value < rows.Count ? Properties.GetValue(rows[value]) : null; }
    }

    internal override object ParseText(string text)
    {
      foreach (var row in Properties.Rows) if (string.Equals(Properties.GetText(row, null), text, StringComparison.CurrentCultureIgnoreCase)) return Properties.GetValue(row);
      return EditValue;
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (!e.Alt && (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && !Properties.ReadOnly)
      {
        int n = Properties.Rows.Count;
        if (n > 0) ItemIndex = Math.Max(0, Math.Min(n - 1, ItemIndex + (e.KeyCode == Keys.Up ? -1 : 1)));
        e.Handled = true;
      }
      base.OnKeyDown(e);
    }

    protected override PopupBaseForm CreatePopupForm() => new PopupLookUpEditForm(this);
  }

  /// <summary>Date editor: typed text is parsed as a date; the drop-down calendar picks one.</summary>
  public class DateEdit : PopupBaseEdit
  {
    public new virtual RepositoryItemDateEdit Properties => (RepositoryItemDateEdit)base.Properties;
    public event Calendar.CustomDrawDayNumberCellEventHandler DrawItem { add => Properties.DrawItem += value; remove => Properties.DrawItem -= value; }
    public virtual DateTime DateTime
    {
      get => EditValue is DateTime d ? d : DateTime.MinValue;
      set => EditValue = value;
    }
    internal override object ParseText(string text)
    {
      if (string.IsNullOrWhiteSpace(text)) return null;
      return DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out var d) ? (object)d : EditValue;
    }
    protected override PopupBaseForm CreatePopupForm() => new PopupDateEditForm(this);
  }

  public class PopupContainerEdit : PopupBaseEdit
  {
    public new virtual RepositoryItemPopupContainerEdit Properties => (RepositoryItemPopupContainerEdit)base.Properties;
    protected override PopupBaseForm CreatePopupForm() => Properties.PopupControl == null ? null : new PopupContainerForm(this);
  }

  public class BaseSpinEdit : ButtonEdit { }

  /// <summary>Numeric editor: the spin button, Up/Down keys and the wheel raise Spin; unless handled, Value steps by Increment within MinValue..MaxValue.</summary>
  public class SpinEdit : BaseSpinEdit
  {
    public SpinEdit() { EditValue = 0m; }
    public event SpinEventHandler Spin;
    public new virtual RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;
    internal override bool TypedValueIsText => false;
    public virtual decimal Value
    {
      get { try { return Convert.ToDecimal(EditValue ?? 0m, CultureInfo.CurrentCulture); } catch (FormatException) { return 0m; } }
      set => EditValue = Properties.Clamp(value);
    }
    internal override object ParseText(string text) => decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, out var d) ? Properties.Clamp(d) : EditValue;
    internal void DoSpin(bool up)
    {
      if (Properties.ReadOnly) return;
      CommitText();
      var e = new SpinEventArgs(up);
      Spin?.Invoke(this, e);
      if (!e.Handled) Value = Value + (up ? Properties.Increment : -Properties.Increment);
    }
    internal override void OnButtonPressed(EditorButton button, Point location) => DoSpin(location.Y < ButtonsRect.Height / 2);
    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) { DoSpin(e.KeyCode == Keys.Up); e.Handled = true; }
      base.OnKeyDown(e);
    }
    protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); if (Focused || MaskBox.Focused) DoSpin(e.Delta > 0); }
  }

  public class BaseCheckEdit : BaseEdit { }

  /// <summary>Check box; the edit value is a bool and a click toggles it.</summary>
  public class CheckEdit : BaseCheckEdit
  {
    string caption = "";
    public CheckEdit() { EditValue = false; }
    public new virtual RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;
    public event EventHandler CheckedChanged;
    public virtual bool Checked { get => EditValue is bool b && b; set => EditValue = value; }
    public virtual void Toggle() { if (!Properties.ReadOnly) Checked = !Checked; }
    public override string Text { get => caption; set { caption = value ?? ""; Invalidate(); } }
    internal override void OnEditValueSet() { base.OnEditValueSet(); CheckedChanged?.Invoke(this, EventArgs.Empty); }
    protected override void OnClick(EventArgs e) { Toggle(); base.OnClick(e); }
    protected override void OnPaint(PaintEventArgs e)
    {
      var a = ViewAppearance;
      using (var b = new SolidBrush(a.BackOr(BackColor))) e.Graphics.FillRectangle(b, ClientRectangle);
      var box = new Rectangle(2, (Height - 13) / 2, 13, 13);
      ControlPaint.DrawCheckBox(e.Graphics, box, (Checked ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat | (Enabled ? 0 : ButtonState.Inactive));
      using (var b = new SolidBrush(a.ForeOr(ForeColor))) using (var sf = a.GetStringFormat())
        e.Graphics.DrawString(caption, ViewFont, b, new Rectangle(box.Right + 3, 0, Width - box.Right - 3, Height), sf);
    }
  }

  /// <summary>Shows the Image held in EditValue, shrunk to fit in Squeeze/Zoom mode or stretched in Stretch mode.</summary>
  public class PictureEdit : BaseEdit
  {
    public new virtual RepositoryItemPictureEdit Properties => (RepositoryItemPictureEdit)base.Properties;
    internal override void PaintContent(Graphics g, AppearanceObject a)
    {
      var img = EditValue as Image;
      if (img == null && EditValue is byte[] bytes) using (var ms = new System.IO.MemoryStream(bytes)) img = Image.FromStream(ms);
      if (img == null) return;
      var c = ClientRect; var mode = Properties.SizeMode;
      Rectangle r;
      if (mode == PictureSizeMode.Stretch) r = c;
      else if (mode == PictureSizeMode.Clip || (mode == PictureSizeMode.Squeeze && img.Width <= c.Width && img.Height <= c.Height))
        r = new Rectangle(c.X + (c.Width - img.Width) / 2, c.Y + (c.Height - img.Height) / 2, img.Width, img.Height);
      else
      {
        float k = Math.Min((float)c.Width / img.Width, (float)c.Height / img.Height);
        int w = (int)(img.Width * k), h = (int)(img.Height * k);
        r = new Rectangle(c.X + (c.Width - w) / 2, c.Y + (c.Height - h) / 2, w, h);
      }
      g.DrawImage(img, r);
    }
    protected override void OnBackColorChanged(EventArgs e) { base.OnBackColorChanged(e); if (!Properties.Appearance.Options.UseBackColor) Properties.Appearance.BackColor = BackColor; }
  }

  public class RadioGroup : BaseEdit
  {
    public new virtual RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)base.Properties;
  }

  public class BaseButton : BaseStyleControl
  {
    public virtual BorderStyles ButtonStyle { get => BorderStyle; set => BorderStyle = value; }
  }

  /// <summary>Push button drawn from its appearance; a click raises Click and sets the form's DialogResult.</summary>
  public class SimpleButton : BaseButton, IButtonControl
  {
    bool hot, down, isDefault; Image image;
    public SimpleButton() { SetStyle(ControlStyles.Selectable | ControlStyles.StandardClick, true); Size = new Size(75, 23); }
    public virtual DialogResult DialogResult { get; set; }
    public virtual Image Image { get => image; set { image = value; Invalidate(); } }
    public void NotifyDefault(bool value) { isDefault = value; Invalidate(); }
    public void PerformClick() { if (CanSelect || Visible) OnClick(EventArgs.Empty); }
    protected override void OnClick(EventArgs e)
    {
      var form = FindForm();
      if (form != null && DialogResult != DialogResult.None) form.DialogResult = DialogResult;
      base.OnClick(e);
    }
    protected override void OnMouseEnter(EventArgs e) { hot = true; Invalidate(); base.OnMouseEnter(e); }
    protected override void OnMouseLeave(EventArgs e) { hot = false; Invalidate(); base.OnMouseLeave(e); }
    protected override void OnMouseDown(MouseEventArgs e) { down = e.Button == MouseButtons.Left; Focus(); Invalidate(); base.OnMouseDown(e); }
    protected override void OnMouseUp(MouseEventArgs e) { down = false; Invalidate(); base.OnMouseUp(e); }
    protected override void OnKeyUp(KeyEventArgs e) { if (e.KeyCode == Keys.Space) PerformClick(); base.OnKeyUp(e); }
    protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
    protected override void OnPaint(PaintEventArgs e)
    {
      var a = ViewAppearance;
      var style = BorderStyle == BorderStyles.Style3D ? LookAndFeelStyle.Style3D : LookAndFeel.ActiveStyle;
      var r = ClientRectangle;
      if (a.Options.UseBackColor && !a.BackColor2.IsEmpty) a.DrawBackground(new GraphicsCache(e.Graphics), r);
      else Draw.Button(e.Graphics, r, a, down && hot, hot, style);
      if (style != LookAndFeelStyle.Style3D && (isDefault || Focused)) using (var p = new Pen(a.BorderColor.IsEmpty ? SystemColors.Highlight : a.BorderColor)) e.Graphics.DrawRectangle(p, 1, 1, Width - 3, Height - 3);
      var text = r;
      if (image != null)
      {
        var ir = new Rectangle(r.X + 4, r.Y + (r.Height - image.Height) / 2, image.Width, image.Height);
        e.Graphics.DrawImage(image, ir);
        text = new Rectangle(ir.Right, r.Y, r.Right - ir.Right, r.Height);
      }
      using (var b = new SolidBrush(Enabled ? a.ForeOr(ForeColor) : SystemColors.GrayText))
      using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center, HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show })
        e.Graphics.DrawString(Text, ViewFont, b, text, sf);
    }
  }

  public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }

  /// <summary>Text label; Default/Horizontal size it to its text, Vertical keeps the width and fits the height to the wrapped text.</summary>
  public class LabelControl : BaseStyleControl
  {
    LabelAutoSizeMode mode;
    public LabelControl() { SetStyle(ControlStyles.SupportsTransparentBackColor, true); TabStop = false; }
    public virtual LabelAutoSizeMode AutoSizeMode { get => mode; set { mode = value; FitSize(); } }
    internal override void OnPropertiesChanged() { FitSize(); base.OnPropertiesChanged(); }
    protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); FitSize(); Invalidate(); }
    protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); FitSize(); }
    protected override void OnResize(EventArgs e) { base.OnResize(e); if (mode == LabelAutoSizeMode.Vertical) FitSize(); }
    bool fitting;
    void FitSize()
    {
      if (fitting || mode == LabelAutoSizeMode.None) return;
      fitting = true;
      try
      {
        if (mode == LabelAutoSizeMode.Vertical) Height = TextRenderer.MeasureText(Text ?? "", ViewFont, new Size(Width, int.MaxValue), TextFormatFlags.WordBreak).Height;
        else Size = TextRenderer.MeasureText(Text ?? "", ViewFont);
      }
      finally { fitting = false; }
    }
    protected override void OnPaint(PaintEventArgs e)
    {
      var a = ViewAppearance;
      if (a.Options.UseBackColor) a.DrawBackground(new GraphicsCache(e.Graphics), ClientRectangle);
      var flags = TextFormatFlags.NoPrefix | (mode == LabelAutoSizeMode.Vertical || a.TextOptions.WordWrap == WordWrap.Wrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine)
           | (a.TextOptions.HAlignment == HorzAlignment.Far ? TextFormatFlags.Right : a.TextOptions.HAlignment == HorzAlignment.Center ? TextFormatFlags.HorizontalCenter : 0);
      TextRenderer.DrawText(e.Graphics, Text, ViewFont, ClientRectangle, Enabled ? a.ForeOr(ForeColor) : SystemColors.GrayText, flags);
    }
  }

  public class XtraPanel : Panel { }

  /// <summary>Panel painted from its appearance (gradient allowed) with a suite border.</summary>
  public class PanelControl : XtraPanel, ISupportLookAndFeel
  {
    BorderStyles border;
    public PanelControl()
    {
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
      Appearance.Changed += (s, e) => { Draw.ApplyTo(this, Appearance); Invalidate(true); };
    }
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public new virtual BorderStyles BorderStyle { get => border; set { border = value; Invalidate(); } }
    internal virtual Rectangle CaptionRect => Rectangle.Empty;
    public override Rectangle DisplayRectangle
    {
      get { var r = base.DisplayRectangle; int w = Draw.BorderWidth(border == BorderStyles.Default ? BorderStyles.Simple : border); r.Inflate(-w, -w); r.Y += CaptionRect.Height; r.Height -= CaptionRect.Height; return r; }
    }
    protected override void OnPaintBackground(PaintEventArgs e)
    {
      using (var b = new SolidBrush(Appearance.BackOr(BackColor))) e.Graphics.FillRectangle(b, ClientRectangle);
      if (Appearance.Options.UseBackColor) Appearance.DrawBackground(new GraphicsCache(e.Graphics), ClientRectangle);
    }
    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);
      Draw.Border(e.Graphics, ClientRectangle, border == BorderStyles.Default ? BorderStyles.Simple : border, Appearance.BorderColor);
    }
  }

  /// <summary>Panel with a caption bar drawn from AppearanceCaption.</summary>
  public class GroupControl : PanelControl
  {
    public GroupControl() { AppearanceCaption.Changed += (s, e) => Invalidate(); }
    public virtual AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
    internal override Rectangle CaptionRect => new Rectangle(0, 0, Width, AppearanceCaption.FontOr(Font).Height + 6);
    protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);
      var cache = new GraphicsCache(e.Graphics);
      var r = CaptionRect;
      if (AppearanceCaption.Options.UseBackColor) AppearanceCaption.DrawBackground(cache, r);
      else e.Graphics.FillRectangle(SystemBrushes.ControlLight, r);
      r.X += 4; r.Width -= 4;
      using (var b = new SolidBrush(AppearanceCaption.ForeOr(ForeColor))) AppearanceCaption.DrawString(cache, Text, r, b);
    }
  }

  public class PopupContainerControl : PanelControl { public PopupContainerControl() { Visible = false; } }

  public class XtraScrollableControl : ScrollableControl, ISupportLookAndFeel
  {
    public XtraScrollableControl() { AutoScroll = true; }
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
  }

  public class XtraUserControl : UserControl, ISupportLookAndFeel
  {
    public XtraUserControl() { Appearance.Changed += (s, e) => Draw.ApplyTo(this, Appearance); }
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
  }

  public class XtraForm : Form, ISupportLookAndFeel
  {
    public XtraForm() { Appearance.Changed += (s, e) => Draw.ApplyTo(this, Appearance); }
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
  }

  public class ListBoxDrawItemEventArgs : EventArgs
  {
    internal ListBoxDrawItemEventArgs(AppearanceObject appearance, DrawItemState state) { Appearance = appearance; State = state; }
    public AppearanceObject Appearance { get; }
    public DrawItemState State { get; }
  }
  public delegate void ListBoxDrawItemEventHandler(object sender, ListBoxDrawItemEventArgs e);
}

// Namespaces the project's files import without naming a type from them.
namespace DevExpress.XtraEditors.KeyboardHandler { public class BaseKeyboardHandler { } }
namespace DevExpress.XtraEditors.ButtonPanel { public class ButtonPanelBase { } }
