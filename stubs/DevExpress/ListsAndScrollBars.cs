// Stand-in for the DevExpress WinForms suite (list boxes, scroll bars and their painters, editor view
// infos): only the members the project's files use, written from their callers, drawn on plain WinForms.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using BorderStyles = DevExpress.XtraEditors.Controls.BorderStyles;

namespace DevExpress.XtraEditors
{
  /// <summary>
  /// Owner-drawn list over DataSource (DisplayMember/ValueMember). Each item raises DrawItem before it is drawn.
  /// It scrolls with the bars of the ListBoxScrollInfo held in the field scrollInfo, whose ValueChanged events
  /// reach OnVScroll/OnHScroll.
  /// </summary>
  public class BaseListBoxControl : BaseStyleControl
  {
    ListBoxScrollInfo scrollInfo;
    object dataSource; string displayMember = "", valueMember = "";
    int selectedIndex = -1, topIndex, hotIndex = -1;
    internal IList ItemList = new ArrayList();

    public BaseListBoxControl()
    {
      SetStyle(ControlStyles.Selectable, true);
      scrollInfo = new ListBoxScrollInfo(this);
      scrollInfo.AddControls(this);
      scrollInfo.HScroll.ValueChanged += OnHScroll;
      scrollInfo.VScroll.ValueChanged += OnVScroll;
    }

    public event ListBoxDrawItemEventHandler DrawItem;
    internal event EventHandler ItemClick;
    public virtual object DataSource { get => dataSource; set { dataSource = value; ItemList = ListSource.GetList(value); UpdateScroll(); Invalidate(); } }
    internal string DisplayMember { get => displayMember; set { displayMember = value ?? ""; Invalidate(); } }
    internal string ValueMember { get => valueMember; set => valueMember = value ?? ""; }
    public virtual object SelectedValue
    {
      get => selectedIndex >= 0 && selectedIndex < ItemList.Count ? ListSource.GetValue(ItemList[selectedIndex], valueMember) : null;
      set { SelectedIndex = -1; for (int i = 0; i < ItemList.Count; i++) if (Equals(ListSource.GetValue(ItemList[i], valueMember), value)) { SelectedIndex = i; break; } }
    }
    internal int SelectedIndex
    {
      get => selectedIndex;
      set { selectedIndex = Math.Max(-1, Math.Min(ItemList.Count - 1, value)); MakeVisible(selectedIndex); Invalidate(); }
    }

    internal int ItemHeight => ViewFont.Height + 4;
    internal int VisibleCount => Math.Max(1, ClientRectangle.Height / ItemHeight);
    internal virtual string GetItemText(int i) => Convert.ToString(ListSource.GetValue(ItemList[i], displayMember));
    internal int ItemAt(Point p) { int i = topIndex + p.Y / ItemHeight; return p.Y >= 0 && i < ItemList.Count ? i : -1; }
    internal void SetItems(IList items) { ItemList = items; UpdateScroll(); Invalidate(); }

    void MakeVisible(int i)
    {
      if (i < 0) return;
      if (i < topIndex) topIndex = i; else if (i >= topIndex + VisibleCount) topIndex = i - VisibleCount + 1;
      UpdateScroll();
    }

    void OnVScroll(object sender, EventArgs e) { topIndex = scrollInfo.VScroll.Value; Invalidate(); }
    void OnHScroll(object sender, EventArgs e) => Invalidate();

    internal void UpdateScroll()
    {
      var vs = scrollInfo?.VScroll;
      if (vs == null) return;
      int max = Math.Max(0, ItemList.Count - VisibleCount);
      topIndex = Math.Max(0, Math.Min(topIndex, max));
      vs.Visible = max > 0;
      vs.SetRange(0, ItemList.Count - 1, VisibleCount, topIndex);
      var b = new Rectangle(Width - vs.PreferredWidth, 0, vs.PreferredWidth, Height);
      if (vs.Bounds != b) vs.Bounds = b;
      if (scrollInfo.HScroll.Visible) scrollInfo.HScroll.Visible = false;
    }

    protected override void OnResize(EventArgs e) { base.OnResize(e); UpdateScroll(); }
    protected override void OnMouseWheel(MouseEventArgs e)
    {
      base.OnMouseWheel(e);
      topIndex -= Math.Sign(e.Delta) * 3; UpdateScroll(); Invalidate();
    }
    protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); int h = ItemAt(e.Location); if (h != hotIndex) { hotIndex = h; Invalidate(); } }
    protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); hotIndex = -1; Invalidate(); }
    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e); Focus();
      int i = ItemAt(e.Location);
      if (i >= 0) { SelectedIndex = i; OnItemClicked(i, e.Location); ItemClick?.Invoke(this, EventArgs.Empty); }
    }
    internal virtual void OnItemClicked(int index, Point p) { }
    protected override bool IsInputKey(Keys keyData) => keyData == Keys.Up || keyData == Keys.Down || base.IsInputKey(keyData);
    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Up) SelectedIndex = Math.Max(0, selectedIndex - 1);
      else if (e.KeyCode == Keys.Down) SelectedIndex = selectedIndex + 1;
      base.OnKeyDown(e);
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      UpdateScroll();
      var baseApp = ViewAppearance;
      using (var b = new SolidBrush(baseApp.BackOr(SystemColors.Window))) e.Graphics.FillRectangle(b, ClientRectangle);
      int right = scrollInfo.VScroll.Visible ? scrollInfo.VScroll.Left : Width;
      for (int i = topIndex; i < ItemList.Count && (i - topIndex) * ItemHeight < Height; i++)
      {
        var r = new Rectangle(0, (i - topIndex) * ItemHeight, right, ItemHeight);
        var a = (AppearanceObject)baseApp.Clone();
        var state = DrawItemState.None;
        if (i == selectedIndex) { state |= DrawItemState.Selected; a.BackColor = SystemColors.Highlight; a.ForeColor = SystemColors.HighlightText; }
        if (i == hotIndex) state |= DrawItemState.HotLight;
        if (!Enabled) state |= DrawItemState.Disabled;
        RaiseDrawItem(new ListBoxDrawItemEventArgs(a, state));
        using (var b = new SolidBrush(a.BackOr(SystemColors.Window))) e.Graphics.FillRectangle(b, r);
        PaintItem(e.Graphics, a, r, i);
      }
      Draw.Border(e.Graphics, ClientRectangle, BorderStyle == BorderStyles.Default ? BorderStyles.Simple : BorderStyle, baseApp.BorderColor);
    }

    internal virtual void RaiseDrawItem(ListBoxDrawItemEventArgs e) => DrawItem?.Invoke(this, e);
    internal virtual void PaintItem(Graphics g, AppearanceObject a, Rectangle r, int i)
    {
      using (var b = new SolidBrush(a.ForeOr(SystemColors.WindowText))) using (var sf = a.GetStringFormat())
        g.DrawString(GetItemText(i), a.FontOr(ViewFont), b, new Rectangle(r.X + 3, r.Y, r.Width - 3, r.Height), sf);
    }
  }

  public class ListBoxControl : BaseListBoxControl { }

  /// <summary>List whose items carry check boxes; clicking an item toggles it.</summary>
  internal class CheckedListBoxControl : BaseListBoxControl
  {
    internal readonly ArrayList Checked = new ArrayList();
    internal override void OnItemClicked(int index, Point p)
    {
      var item = ItemList[index];
      if (Checked.Contains(item)) Checked.Remove(item); else Checked.Add(item);
      Invalidate();
    }
    internal override string GetItemText(int i) => ItemList[i] == null || ItemList[i] is DBNull ? "(Blanks)" : Convert.ToString(ItemList[i]);
    internal override void PaintItem(Graphics g, AppearanceObject a, Rectangle r, int i)
    {
      var box = new Rectangle(r.X + 2, r.Y + (r.Height - 13) / 2, 13, 13);
      ControlPaint.DrawCheckBox(g, box, (Checked.Contains(ItemList[i]) ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat);
      base.PaintItem(g, a, new Rectangle(box.Right + 2, r.Y, r.Width - box.Right - 2, r.Height), i);
    }
  }

  /// <summary>The two scroll bars of a list box, built by the overridable CreateHScroll/CreateVScroll.</summary>
  public class ListBoxScrollInfo : IDisposable
  {
    HScrollBar h; VScrollBar v;
    public ListBoxScrollInfo(BaseListBoxControl container) { }
    public virtual HScrollBar HScroll => h ?? (h = CreateHScroll());
    public virtual VScrollBar VScroll => v ?? (v = CreateVScroll());
    protected virtual HScrollBar CreateHScroll() => new HScrollBar();
    protected virtual VScrollBar CreateVScroll() => new VScrollBar();
    public virtual void AddControls(Control container)
    {
      container.Controls.Add(HScroll); container.Controls.Add(VScroll);
      (container as BaseListBoxControl)?.UpdateScroll();
    }
    public virtual void RemoveControls(Control container) { container.Controls.Remove(HScroll); container.Controls.Remove(VScroll); }
    public virtual void Dispose() { h?.Dispose(); v?.Dispose(); }
  }

  /// <summary>
  /// Scroll bar drawn by its Painter (made once by CreateScrollBarPainter): arrows step by one, the track by a
  /// page, the thumb drags. Changes raise Scroll and ValueChanged.
  /// </summary>
  public class ScrollBarBase : Control, ISupportLookAndFeel
  {
    int min, max = 100, large = 10, value;
    ScrollBarPainterBase painter;
    internal ScrollBarState PartState;
    internal bool LeftDown, RightDown, ThumbHot;
    int dragOffset = -1;
    readonly Timer repeat = new Timer { Interval = 80 };
    Action repeatAction;

    public ScrollBarBase()
    {
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
      SetStyle(ControlStyles.Selectable, false);
      repeat.Tick += (s, e) => repeatAction?.Invoke();
    }

    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public virtual bool ScrollBarAutoSize { get; set; }
    public virtual ScrollBarType ScrollBarType => ScrollBarType.Horizontal;
    public event ScrollEventHandler Scroll;
    public event EventHandler ValueChanged;
    protected virtual ScrollBarPainterBase CreateScrollBarPainter() => new FlatScrollBarPainter();
    protected internal virtual ScrollBarPainterBase Painter => painter ?? (painter = CreateScrollBarPainter());

    public virtual int Value
    {
      get => value;
      set { int v = Math.Max(min, Math.Min(MaxValue, value)); if (v == this.value) return; this.value = v; Invalidate(); ValueChanged?.Invoke(this, EventArgs.Empty); }
    }
    int MaxValue => Math.Max(min, max - large + 1);
    internal int PreferredWidth => SystemInformation.VerticalScrollBarWidth;
    internal int PreferredHeight => SystemInformation.HorizontalScrollBarHeight;

    internal void SetRange(int minimum, int maximum, int largeChange, int val)
    {
      min = minimum; max = Math.Max(minimum, maximum); large = Math.Max(1, largeChange);
      value = Math.Max(min, Math.Min(MaxValue, val));
      Invalidate();
    }

    bool Vertical => ScrollBarType == ScrollBarType.Vertical;
    int Length => Vertical ? Height : Width;
    int Thick => Vertical ? Width : Height;
    Rectangle Part(int from, int size) => Vertical ? new Rectangle(0, from, Width, size) : new Rectangle(from, 0, size, Height);
    int ButtonSize => Math.Min(Thick, Length / 2);
    int TrackLength => Math.Max(0, Length - 2 * ButtonSize);
    int ThumbSize => Math.Max(Math.Min(8, TrackLength), max - min + 1 <= 0 ? TrackLength : TrackLength * large / (max - min + 1));
    int ThumbPos => ButtonSize + (MaxValue == min ? 0 : (TrackLength - ThumbSize) * (value - min) / (MaxValue - min));
    internal Rectangle DecRect => Part(0, ButtonSize);
    internal Rectangle IncRect => Part(Length - ButtonSize, ButtonSize);
    internal Rectangle ThumbRect => Part(ThumbPos, ThumbSize);

    void Step(int delta, ScrollEventType type)
    {
      int old = value;
      Value = value + delta;
      Scroll?.Invoke(this, new ScrollEventArgs(type, old, value, Vertical ? ScrollOrientation.VerticalScroll : ScrollOrientation.HorizontalScroll));
    }

    protected override void OnMouseDown(MouseEventArgs e)
    {
      LeftDown = e.Button == MouseButtons.Left; RightDown = e.Button == MouseButtons.Right;
      if (LeftDown && Enabled)
      {
        if (DecRect.Contains(e.Location)) { PartState = ScrollBarState.DecButtonPressed; repeatAction = () => Step(-1, ScrollEventType.SmallDecrement); }
        else if (IncRect.Contains(e.Location)) { PartState = ScrollBarState.IncButtonPressed; repeatAction = () => Step(1, ScrollEventType.SmallIncrement); }
        else if (ThumbRect.Contains(e.Location)) { dragOffset = (Vertical ? e.Y : e.X) - ThumbPos; repeatAction = null; }
        else
        {
          bool before = (Vertical ? e.Y : e.X) < ThumbPos;
          repeatAction = () => Step(before ? -large : large, before ? ScrollEventType.LargeDecrement : ScrollEventType.LargeIncrement);
        }
        repeatAction?.Invoke();
        if (repeatAction != null) repeat.Start();
      }
      Invalidate();
      base.OnMouseDown(e);
    }

    protected override void OnMouseMove(MouseEventArgs e)
    {
      if (dragOffset >= 0 && TrackLength > ThumbSize)
      {
        int pos = (Vertical ? e.Y : e.X) - dragOffset - ButtonSize;
        int old = value;
        Value = min + (int)Math.Round((double)pos * (MaxValue - min) / (TrackLength - ThumbSize));
        if (old != value) Scroll?.Invoke(this, new ScrollEventArgs(ScrollEventType.ThumbTrack, old, value, Vertical ? ScrollOrientation.VerticalScroll : ScrollOrientation.HorizontalScroll));
      }
      else if (!LeftDown)
      {
        var s = DecRect.Contains(e.Location) ? ScrollBarState.DecButtonHot : IncRect.Contains(e.Location) ? ScrollBarState.IncButtonHot : ScrollBarState.Normal;
        bool th = ThumbRect.Contains(e.Location);
        if (s != PartState || th != ThumbHot) { PartState = s; ThumbHot = th; Invalidate(); }
      }
      base.OnMouseMove(e);
    }

    protected override void OnMouseUp(MouseEventArgs e)
    {
      repeat.Stop(); repeatAction = null; dragOffset = -1; LeftDown = RightDown = false; PartState = ScrollBarState.Normal;
      Invalidate();
      base.OnMouseUp(e);
    }
    protected override void OnMouseLeave(EventArgs e) { if (!LeftDown) { PartState = ScrollBarState.Normal; ThumbHot = false; Invalidate(); } base.OnMouseLeave(e); }
    protected override void Dispose(bool disposing) { if (disposing) repeat.Dispose(); base.Dispose(disposing); }

    protected override void OnPaint(PaintEventArgs e)
    {
      var info = new ScrollBarInfoArgs(this, new GraphicsCache(e.Graphics), ClientRectangle, DecRect, IncRect, ThumbRect, PartState, Enabled ? ObjectState.Normal : ObjectState.Disabled);
      Painter.DrawObject(info);
    }

    internal ObjectState ThumbState(bool canPress) => !Enabled ? ObjectState.Disabled : dragOffset >= 0 && canPress ? ObjectState.Pressed : ThumbHot ? ObjectState.Hot : ObjectState.Normal;
  }

  public class HScrollBar : ScrollBarBase
  {
    public HScrollBar() { Height = PreferredHeight; }
    public override ScrollBarType ScrollBarType => ScrollBarType.Horizontal;
    protected internal virtual ScrollBarState State => PartState | (LeftDown ? ScrollBarState.LeftButtonDown : 0) | (RightDown ? ScrollBarState.RightButtonDown : 0);
  }

  public class VScrollBar : ScrollBarBase
  {
    public VScrollBar() { Width = PreferredWidth; }
    public override ScrollBarType ScrollBarType => ScrollBarType.Vertical;
    protected internal virtual SpinButtonState State => (SpinButtonState)(int)(PartState | (LeftDown ? ScrollBarState.LeftButtonDown : 0));
  }
}

namespace DevExpress.XtraEditors.ViewInfo
{
  /// <summary>Layout of an editor: the client area inside the border and the text box area.</summary>
  public class BaseEditViewInfo : ObjectInfoArgs
  {
    internal BaseEdit Owner;
    public virtual Rectangle ClientRect => Owner.ClientRect;
    public virtual BorderPainter BorderPainter => BorderHelper.GetPainter(Owner.ViewBorderStyle);
  }
  public class TextEditViewInfo : BaseEditViewInfo { public virtual Rectangle MaskBoxRect => ((TextEdit)Owner).MaskBoxRect; }
  public class MemoEditViewInfo : TextEditViewInfo
  {
    /// <summary>Height of the client area that shows the whole text wrapped at the given width.</summary>
    public virtual int CalcHeight(GraphicsCache cache, int width)
    {
      var size = cache.Graphics.MeasureString(Owner.Text ?? "", Owner.ViewFont, Math.Max(1, width));
      return (int)Math.Ceiling(size.Height) + 3;
    }
  }
  public class ButtonEditViewInfo : TextEditViewInfo { }
  public class PopupBaseEditViewInfo : ButtonEditViewInfo { }
  public class PopupBaseAutoSearchEditViewInfo : PopupBaseEditViewInfo { }
  public class ComboBoxViewInfo : PopupBaseAutoSearchEditViewInfo { }
  public class LookUpEditViewInfo : PopupBaseAutoSearchEditViewInfo { }
  public class DateEditViewInfo : PopupBaseEditViewInfo { }
  public class PopupContainerEditViewInfo : PopupBaseEditViewInfo { }

  [Flags] public enum ScrollBarState { Normal = 0, LeftButtonDown = 1, RightButtonDown = 2, IncButtonHot = 4, IncButtonPressed = 8, DecButtonHot = 16, DecButtonPressed = 32 }
  [Flags] public enum SpinButtonState { Normal = 0, Default = 0xFF }
  public enum ScrollBarType { Horizontal, Vertical }

  public class ScrollBarInfoArgs : ObjectInfoArgs
  {
    internal ScrollBarInfoArgs(ScrollBarBase bar, GraphicsCache cache, Rectangle bounds, Rectangle dec, Rectangle inc, Rectangle thumb, ScrollBarState barState, ObjectState state)
    { ScrollBar = bar; Cache = cache; Bounds = bounds; DecButtonBounds = dec; IncButtonBounds = inc; ThumbButtonBounds = thumb; ScrollBarState = barState; State = state; }
    public Rectangle DecButtonBounds { get; }
    public Rectangle IncButtonBounds { get; }
    public Rectangle ThumbButtonBounds { get; }
    public ScrollBarBase ScrollBar { get; }
    public ScrollBarState ScrollBarState { get; }
  }

  public class ScrollBarThumbInfoArgs : ObjectInfoArgs { }

  public class ScrollBarArrowArgs : ObjectInfoArgs
  {
    public ScrollBarArrowArgs(GraphicsCache cache, Rectangle bounds, ObjectState state, ScrollButton direction) { Cache = cache; Bounds = bounds; State = state; Direction = direction; }
    internal ScrollButton Direction { get; }
    public Color DisabledColor { get; set; } = SystemColors.GrayText;
    public Color NormalColor { get; set; } = SystemColors.ControlText;
  }

  /// <summary>Draws a scroll arrow in NormalColor, or DisabledColor when disabled.</summary>
  public class ScrollBarArrowPainter : ObjectPainter
  {
    public override void DrawObject(ObjectInfoArgs e)
    {
      if (e is ScrollBarArrowArgs a && a.Bounds.Width > 0 && a.Bounds.Height > 0)
        Draw.Arrow(a.Graphics, a.Bounds, a.Direction, a.State == ObjectState.Disabled ? a.DisabledColor : a.NormalColor);
    }
  }

  public class ScrollBarPainterBase : ObjectPainter
  {
    protected virtual ObjectPainter CreateScrollBarThumbPainter() => new FlatScrollBarThumbPainter();
    internal ObjectPainter Thumb;
    internal ObjectPainter ThumbCore => Thumb ?? (Thumb = CreateScrollBarThumbPainter());
  }

  /// <summary>Draws the arrow buttons, then each scroll area (before and after the thumb), then the thumb.</summary>
  public class FlatScrollBarPainter : ScrollBarPainterBase
  {
    protected virtual ObjectPainter ThumbPainter => ThumbCore;
    public override void DrawObject(ObjectInfoArgs info)
    {
      var e = (ScrollBarInfoArgs)info;
      var arrows = new ScrollBarArrowPainter();
      bool v = e.ScrollBar.ScrollBarType == ScrollBarType.Vertical;
      foreach (var inc in new[] { false, true })
      {
        var r = inc ? e.IncButtonBounds : e.DecButtonBounds;
        bool pressed = e.ScrollBarState == (inc ? ScrollBarState.IncButtonPressed : ScrollBarState.DecButtonPressed);
        e.Graphics.FillRectangle(pressed ? SystemBrushes.ControlDark : SystemBrushes.Control, r);
        ControlPaint.DrawBorder3D(e.Graphics, r, pressed ? Border3DStyle.Flat : Border3DStyle.RaisedInner);
        arrows.DrawObject(new ScrollBarArrowArgs(e.Cache, r, e.State, inc ? (v ? ScrollButton.Down : ScrollButton.Right) : (v ? ScrollButton.Up : ScrollButton.Left)));
      }
      var t = e.ThumbButtonBounds;
      var decArea = v ? Rectangle.FromLTRB(e.Bounds.Left, e.DecButtonBounds.Bottom, e.Bounds.Right, t.Top) : Rectangle.FromLTRB(e.DecButtonBounds.Right, e.Bounds.Top, t.Left, e.Bounds.Bottom);
      var incArea = v ? Rectangle.FromLTRB(e.Bounds.Left, t.Bottom, e.Bounds.Right, e.IncButtonBounds.Top) : Rectangle.FromLTRB(t.Right, e.Bounds.Top, e.IncButtonBounds.Left, e.Bounds.Bottom);
      DrawNormalScrollArea(e, decArea, false);
      DrawNormalScrollArea(e, incArea, true);
      var thumb = ThumbPainter;
      bool canPress = (thumb as ScrollBarThumbPainter)?.Pressable ?? false;
      if (t.Width > 0 && t.Height > 0 && e.State != ObjectState.Disabled)
        thumb.DrawObject(new ScrollBarThumbInfoArgs { Cache = e.Cache, Bounds = t, State = e.ScrollBar.ThumbState(canPress) });
    }
    protected virtual void DrawNormalScrollArea(ScrollBarInfoArgs e, Rectangle bounds, bool isInc) { if (bounds.Width > 0 && bounds.Height > 0) e.Graphics.FillRectangle(SystemBrushes.ControlLight, bounds); }
    protected virtual void DrawPressedScrollArea(ScrollBarInfoArgs e, Rectangle bounds, bool isInc) { if (bounds.Width > 0 && bounds.Height > 0) e.Graphics.FillRectangle(SystemBrushes.ControlDark, bounds); }
  }

  public class ScrollBarThumbPainter : ObjectPainter
  {
    protected virtual bool CanBePressed => false;
    internal bool Pressable => CanBePressed;
    public override void DrawObject(ObjectInfoArgs e)
    {
      e.Graphics.FillRectangle(e.State == ObjectState.Pressed ? SystemBrushes.ControlDarkDark : e.State == ObjectState.Hot ? SystemBrushes.ControlDark : SystemBrushes.ControlDark, e.Bounds);
    }
  }
  public class FlatScrollBarThumbPainter : ScrollBarThumbPainter { }

  /// <summary>Scroll bar of a scrollable control, described apart from a control; it paints with its own painter.</summary>
  public class ScrollBarViewInfo
  {
    ScrollBarPainterBase painter;
    protected virtual ScrollBarPainterBase CreateScrollBarPainter() => new FlatScrollBarPainter();
    internal ScrollBarPainterBase Painter => painter ?? (painter = CreateScrollBarPainter());
  }

  public class ScrollBarViewInfoWithHandler : ScrollBarViewInfo
  {
    readonly XtraScrollableControl owner;
    internal bool LeftDown, RightDown;
    public ScrollBarViewInfoWithHandler(XtraScrollableControl owner) { this.owner = owner; }
    public virtual void OnMouseDown(MouseEventArgs e) { LeftDown = e.Button == MouseButtons.Left; RightDown = e.Button == MouseButtons.Right; }
    protected virtual void Invalidate() => owner?.Invalidate();
  }

  public class HScrollBarViewInfoWithHandler : ScrollBarViewInfoWithHandler
  {
    public HScrollBarViewInfoWithHandler(XtraScrollableControl owner) : base(owner) { }
    protected ScrollBarState State => (LeftDown ? ScrollBarState.LeftButtonDown : 0) | (RightDown ? ScrollBarState.RightButtonDown : 0);
  }

  public class VScrollBarViewInfoWithHandler : ScrollBarViewInfoWithHandler
  {
    public VScrollBarViewInfoWithHandler(XtraScrollableControl owner) : base(owner) { }
    protected SpinButtonState State => LeftDown ? (SpinButtonState)(int)ScrollBarState.LeftButtonDown : SpinButtonState.Normal;
  }
}
