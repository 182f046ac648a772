// Stand-in for the DevExpress WinForms suite (tab control, chart control, filter control): only the
// members the project's files use, written from their callers, drawn on plain WinForms.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Menu;

namespace DevExpress.XtraTab
{
  public class PageAppearance
  {
    internal event EventHandler Changed;
    public PageAppearance() { foreach (var a in new[] { Header, HeaderActive, PageClient }) a.Changed += (s, e) => Changed?.Invoke(this, e); }
    public AppearanceObject Header { get; } = new AppearanceObject();
    public AppearanceObject HeaderActive { get; } = new AppearanceObject();
    public AppearanceObject PageClient { get; } = new AppearanceObject();
  }

  /// <summary>Page of a tab control; its caption is Text and its client colours come from PageClient.</summary>
  public class XtraTabPage : Panel
  {
    public XtraTabPage() { Appearance.Changed += (s, e) => { Draw(); Parent?.Invalidate(); }; }
    public virtual PageAppearance Appearance { get; }  = new PageAppearance();
    public override string Text { get => base.Text; set { base.Text = value; Parent?.Invalidate(); } }
    internal void Draw()
    {
      var a = Appearance.PageClient;
      if (a.Options.UseBackColor) BackColor = Color.FromArgb(255, a.BackColor);
      else if (Parent is XtraTabControl t && t.AppearancePage.PageClient.Options.UseBackColor) BackColor = Color.FromArgb(255, t.AppearancePage.PageClient.BackColor);
    }
  }

  public class XtraTabPageCollection : CollectionBase
  {
    readonly XtraTabControl owner;
    internal XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
    public XtraTabPage this[int index] => (XtraTabPage)List[index];
    public void Add(XtraTabPage page) => List.Add(page);
    public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) List.Add(p); }
    public void Remove(XtraTabPage page) => List.Remove(page);
    internal int IndexOf(XtraTabPage page) => List.IndexOf(page);
    protected override void OnInsertComplete(int index, object value) => owner.PageAdded((XtraTabPage)value);
    protected override void OnRemoveComplete(int index, object value) => owner.PageRemoved((XtraTabPage)value);
    // Clear removes the pages without OnRemoveComplete: the control drops them and selects nothing, as when the last page goes.
    protected override void OnClear() { foreach (XtraTabPage page in List) owner.Controls.Remove(page); }
    protected override void OnClearComplete() => owner.PagesCleared();
  }

  public class TabPageChangedEventArgs : EventArgs
  {
    internal TabPageChangedEventArgs(XtraTabPage prev, XtraTabPage page) { PrevPage = prev; Page = page; }
    public XtraTabPage Page { get; }
    public XtraTabPage PrevPage { get; }
  }
  public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

  /// <summary>
  /// Tab control: a strip of page headers (from FirstVisiblePageIndex; arrows scroll it when it overflows) over the
  /// selected page. Clicking a header selects its page and raises SelectedPageChanged.
  /// </summary>
  public class XtraTabControl : Control, ISupportLookAndFeel, ISupportInitialize
  {
    int selected = -1, first;
    public XtraTabControl()
    {
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
      TabPages = new XtraTabPageCollection(this);
      Appearance.Changed += (s, e) => Invalidate();
      AppearancePage.Changed += (s, e) => { foreach (XtraTabPage p in TabPages) p.Draw(); Invalidate(); };
    }
    public void BeginInit() { }
    public void EndInit() { }
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual PageAppearance AppearancePage { get; } = new PageAppearance();
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public virtual XtraTabPageCollection TabPages { get; }
    public event TabPageChangedEventHandler SelectedPageChanged;

    public virtual int FirstVisiblePageIndex { get => first; set { first = Math.Max(0, Math.Min(value, TabPages.Count - 1)); Invalidate(); } }
    public virtual XtraTabPage SelectedTabPage { get => selected >= 0 && selected < TabPages.Count ? TabPages[selected] : null; set => SelectedTabPageIndex = TabPages.IndexOf(value); }
    public virtual int SelectedTabPageIndex
    {
      get => selected;
      set
      {
        if (value < -1 || value >= TabPages.Count || value == selected) return;
        var prev = SelectedTabPage;
        selected = value;
        UpdatePages();
        SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, SelectedTabPage));
      }
    }

    int HeaderHeight => Font.Height + 10;
    public override Rectangle DisplayRectangle => new Rectangle(1, HeaderHeight, Math.Max(0, Width - 2), Math.Max(0, Height - HeaderHeight - 1));

    internal void PageAdded(XtraTabPage page)
    {
      page.Visible = false;
      Controls.Add(page);
      page.Draw();
      if (selected < 0) SelectedTabPageIndex = 0; else UpdatePages();
    }
    internal void PageRemoved(XtraTabPage page)
    {
      Controls.Remove(page);
      if (selected >= TabPages.Count) { selected = -1; SelectedTabPageIndex = TabPages.Count - 1; } else UpdatePages();
    }
    internal void PagesCleared() { first = 0; SelectedTabPageIndex = -1; }
    void UpdatePages()
    {
      var r = DisplayRectangle;
      for (int i = 0; i < TabPages.Count; i++) { TabPages[i].Bounds = r; TabPages[i].Visible = i == selected; }
      Invalidate();
    }
    protected override void OnResize(EventArgs e) { base.OnResize(e); UpdatePages(); }
    protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); UpdatePages(); }

    Rectangle HeaderRect(Graphics g, int i, ref int x)
    {
      var p = TabPages[i];
      var font = (i == selected ? AppearancePage.HeaderActive : AppearancePage.Header).FontOr(Font);
      int w = (int)g.MeasureString(p.Text ?? "", font).Width + 16;
      var r = new Rectangle(x, 2, w, HeaderHeight - 2);
      x += w;
      return r;
    }
    bool Overflows(Graphics g) { int x = 2; for (int i = 0; i < TabPages.Count; i++) HeaderRect(g, i, ref x); return x > Width - 40; }
    Rectangle PrevArrow => new Rectangle(Width - 36, 3, 16, HeaderHeight - 6);
    Rectangle NextArrow => new Rectangle(Width - 18, 3, 16, HeaderHeight - 6);

    protected override void OnPaint(PaintEventArgs e)
    {
      var g = e.Graphics; var cache = new Utils.Drawing.GraphicsCache(g);
      using (var b = new SolidBrush(Appearance.BackOr(Parent?.BackColor ?? SystemColors.Control))) g.FillRectangle(b, ClientRectangle);
      int x = 2; bool overflow = Overflows(g);
      for (int i = first; i < TabPages.Count; i++)
      {
        var r = HeaderRect(g, i, ref x);
        if (overflow && r.Right > Width - 40) break;
        var a = AppearanceObject.Combine(i == selected ? TabPages[i].Appearance.HeaderActive : TabPages[i].Appearance.Header, i == selected ? AppearancePage.HeaderActive : AppearancePage.Header);
        if (i != selected) r = new Rectangle(r.X, r.Y + 2, r.Width, r.Height - 2);
        using (var b = new SolidBrush(a.BackOr(i == selected ? SystemColors.Window : SystemColors.Control))) g.FillRectangle(b, r);
        if (!a.BackColor2.IsEmpty) a.DrawBackground(cache, r);
        g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height);
        using (var b = new SolidBrush(a.ForeOr(ForeColor))) using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
          g.DrawString(TabPages[i].Text, a.FontOr(Font), b, r, sf);
      }
      if (overflow) { XtraEditors.Draw.Arrow(g, PrevArrow, ScrollButton.Left, ForeColor); XtraEditors.Draw.Arrow(g, NextArrow, ScrollButton.Right, ForeColor); }
      g.DrawRectangle(SystemPens.ControlDark, 0, HeaderHeight - 1, Width - 1, Height - HeaderHeight);
    }

    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e);
      using (var g = CreateGraphics())
      {
        bool overflow = Overflows(g);
        if (overflow && PrevArrow.Contains(e.Location)) { FirstVisiblePageIndex--; return; }
        if (overflow && NextArrow.Contains(e.Location)) { FirstVisiblePageIndex++; return; }
        int x = 2;
        for (int i = first; i < TabPages.Count; i++) if (HeaderRect(g, i, ref x).Contains(e.Location)) { SelectedTabPageIndex = i; return; }
      }
    }
  }
}

namespace DevExpress.XtraCharts
{
  public class GridLines { public Color Color { get; set; } = Color.LightGray; public Color MinorColor { get; set; } = Color.WhiteSmoke; }
  public class AxisLabel { public Font Font { get; set; } public Color TextColor { get; set; } = Color.Black; }
  public class AxisTitle { public Font Font { get; set; } public Color TextColor { get; set; } = Color.Black; }
  public class Axis
  {
    public GridLines GridLines { get; } = new GridLines();
    public AxisLabel Label { get; } = new AxisLabel();
    public AxisTitle Title { get; } = new AxisTitle();
  }
  public class AxisX : Axis { }
  public class AxisY : Axis { }
  public class Diagram { }
  /// <summary>The plot area, filled with a vertical gradient from BackColor to BackColor2.</summary>
  public class XYDiagramPane { public Color BackColor { get; set; } = Color.White; public Color BackColor2 { get; set; } = Color.White; }
  public class XYDiagram : Diagram
  {
    public virtual XYDiagramPane DefaultPane { get; } = new XYDiagramPane();
    public virtual AxisX AxisX { get; } = new AxisX();
    public virtual AxisY AxisY { get; } = new AxisY();
  }

  /// <summary>Chart control; an XY diagram is drawn as a plot area with its axes and their major and minor grid lines.</summary>
  public class ChartControl : Control
  {
    public ChartControl() { SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true); }
    public virtual Diagram Diagram { get; set; } = new XYDiagram();
    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);
      var g = e.Graphics;
      g.Clear(BackColor);
      if (!(Diagram is XYDiagram d)) return;
      var plot = new Rectangle(40, 10, Width - 50, Height - 40);
      if (plot.Width <= 0 || plot.Height <= 0) return;
      using (var fill = new System.Drawing.Drawing2D.LinearGradientBrush(plot, d.DefaultPane.BackColor, d.DefaultPane.BackColor2, 90f)) g.FillRectangle(fill, plot);
      const int n = 5;
      for (int i = 1; i < 2 * n; i++)
      {
        bool major = i % 2 == 0;
        using (var px = new Pen(major ? d.AxisX.GridLines.Color : d.AxisX.GridLines.MinorColor)) g.DrawLine(px, plot.X + plot.Width * i / (2 * n), plot.Top, plot.X + plot.Width * i / (2 * n), plot.Bottom);
        using (var py = new Pen(major ? d.AxisY.GridLines.Color : d.AxisY.GridLines.MinorColor)) g.DrawLine(py, plot.Left, plot.Y + plot.Height * i / (2 * n), plot.Right, plot.Y + plot.Height * i / (2 * n));
      }
      using (var ax = new Pen(d.AxisX.Label.TextColor)) { g.DrawLine(ax, plot.Left, plot.Bottom, plot.Right, plot.Bottom); g.DrawLine(ax, plot.Left, plot.Top, plot.Left, plot.Bottom); }
    }
  }
}

namespace DevExpress.XtraCharts.Native { public class ChartDebugController { } }

namespace DevExpress.XtraEditors.Filtering
{
  public class ShowFilterControlMenuEventArgs : EventArgs
  {
    internal ShowFilterControlMenuEventArgs(DXPopupMenu menu, Point point) { Menu = menu; Point = point; }
    public bool Cancel { get; set; }
    public DXPopupMenu Menu { get; }
    public Point Point { get; }
  }
  public delegate void ShowFilterControlMenuEventHandler(object sender, ShowFilterControlMenuEventArgs e);

  public class ShowValueEditorEventArgs : EventArgs
  {
    internal ShowValueEditorEventArgs(BaseEdit editor) { Editor = editor; }
    public BaseEdit Editor { get; }
  }
  public delegate void ShowValueEditorEventHandler(object sender, ShowValueEditorEventArgs e);
}

namespace DevExpress.XtraEditors
{
  /// <summary>Filter criteria editor of the filter builder; the project only styles it.</summary>
  public class FilterControl : Control
  {
    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual AppearanceObject AppearanceTreeLine { get; } = new AppearanceObject();
    public virtual Color AppearanceEmptyValueColor { get; set; }
    public virtual Color AppearanceFieldNameColor { get; set; }
    public virtual Color AppearanceGroupOperatorColor { get; set; }
    public virtual Color AppearanceOperatorColor { get; set; }
    public virtual Color AppearanceValueColor { get; set; }
#pragma warning disable CS0067 // raised by the filter builder's editing, which this stand-in does not have
    public event Filtering.ShowValueEditorEventHandler BeforeShowValueEditor;
    public event Filtering.ShowFilterControlMenuEventHandler ShowFilterControlMenu;
#pragma warning restore CS0067
  }
}

namespace DevExpress.XtraEditors.DXErrorProvider { public class DXErrorProvider : Component { } }
