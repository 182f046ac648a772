// Stand-in for the DevExpress WinForms suite (grid layout, painting, mouse handling, registrators,
// scrolling, bands, filter popup): only the members the project's files use, written from their callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Popup;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Drawing;
using DevExpress.XtraGrid.Menu;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.BandedGrid.ViewInfo;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Base.Handler;
using DevExpress.XtraGrid.Views.Base.ViewInfo;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using BorderStyles = DevExpress.XtraEditors.Controls.BorderStyles;

namespace DevExpress.XtraGrid.Views.Base.ViewInfo
{
  public class BaseViewInfo : ObjectInfoArgs
  {
    public BaseViewInfo(BaseView view) { View = view; }
    public virtual BaseView View { get; }
  }
  public class ColumnViewInfo : BaseViewInfo { public ColumnViewInfo(ColumnView view) : base(view) { } }
  public class BaseHitInfo { }
}

namespace DevExpress.XtraGrid.Views.Base
{
  public class FilterControlEventArgs : EventArgs
  {
    internal FilterControlEventArgs(FilterEditor.FilterBuilder builder, FilterControl control) { FilterBuilder = builder; FilterControl = control; }
    public FilterEditor.FilterBuilder FilterBuilder { get; }
    public FilterControl FilterControl { get; }
  }
  public delegate void FilterControlEventHandler(object sender, FilterControlEventArgs e);
}

namespace DevExpress.XtraGrid.Views.Base.Handler
{
  /// <summary>Mouse input of a view. Each handler first raises the view's matching event; a handled DXMouseEventArgs stops it.</summary>
  public class BaseViewHandler
  {
    public BaseViewHandler(BaseView view) { View = view; }
    public virtual BaseView View { get; }
    internal bool DoMouseDown(MouseEventArgs e) => OnMouseDown(e);
    internal bool DoMouseUp(MouseEventArgs e) => OnMouseUp(e);
    internal bool DoMouseMove(MouseEventArgs e) => OnMouseMove(e);
    internal void DoClick(MouseEventArgs e) => OnClick(e);
    internal void DoDoubleClick(MouseEventArgs e) => OnDoubleClick(e);
    internal void DoMouseLeave(EventArgs e) => OnMouseLeave(e);

    protected virtual bool OnMouseDown(MouseEventArgs ev) { var e = DXMouseEventArgs.GetMouseArgs(ev); View.RaiseMouse("down", e); return e.Handled; }
    protected virtual bool OnMouseUp(MouseEventArgs ev) { var e = DXMouseEventArgs.GetMouseArgs(ev); View.RaiseMouse("up", e); return e.Handled; }
    protected virtual bool OnMouseMove(MouseEventArgs ev) { var e = DXMouseEventArgs.GetMouseArgs(ev); View.RaiseMouse("move", e); return e.Handled; }
    protected virtual void OnClick(MouseEventArgs ev) => View.RaiseClick(ev, false);
    protected virtual void OnDoubleClick(MouseEventArgs ev) => View.RaiseClick(ev, true);
    protected virtual void OnMouseLeave(EventArgs e) { }
  }
}

namespace DevExpress.XtraGrid.Views.Grid.Handler
{
  /// <summary>
  /// Grid mouse behaviour: a click on a cell focuses it (a second click on the focused cell opens its editor,
  /// a check box toggles), a header click sorts, a header edge drags the width, the filter glyph opens the
  /// checked filter popup, the right button raises the grid menu.
  /// </summary>
  public class GridHandler : BaseViewHandler
  {
    GridColumn pressedColumn, resizeColumn; int resizeX, resizeWidth;
    public GridHandler(GridView view) : base(view) { }
    GridView Grid => (GridView)View;

    protected override bool OnMouseDown(MouseEventArgs ev)
    {
      if (base.OnMouseDown(ev) || DXMouseEventArgs.GetMouseArgs(ev).Handled) return true;
      var v = Grid; var hi = v.CalcHitInfo(ev.Location);
      pressedColumn = null;
      if (hi.RowHandle >= 0 && (hi.InRow || hi.InRowCell)) { bool same = v.FocusedRowHandle == hi.RowHandle && hi.Column != null && v.FocusedColumn == hi.Column; v.FocusedRowHandle = hi.RowHandle; if (hi.Column != null) v.FocusedColumn = hi.Column; if (ev.Button == MouseButtons.Left && hi.InRowCell) CellDown(v, hi, same); return true; }
      if (ev.Button != MouseButtons.Left) return false;
      if (hi.Code == HitCode.ColumnEdge && v.OptionsCustomization.AllowColumnResizing) { resizeColumn = hi.Column; resizeX = ev.X; resizeWidth = hi.Column.Width; }
      else if (hi.Code == HitCode.BandEdge && hi.EdgeColumn != null && v.OptionsCustomization.AllowColumnResizing) { resizeColumn = hi.EdgeColumn; resizeX = ev.X; resizeWidth = resizeColumn.Width; }
      else if (hi.Code == HitCode.FilterButton) v.MakeFilterPopup(hi.Column).Show();
      else if (hi.Code == HitCode.Column) pressedColumn = hi.Column;
      else if (hi.Code == HitCode.FilterClose) v.ClearColumnsFilter();
      return false;
    }

    void CellDown(GridView v, GridHitInfo hi, bool wasFocused)
    {
      var expand = hi.ExpandButton;
      if (expand) { v.SetMasterRowExpanded(hi.RowHandle, !v.GetMasterRowExpanded(hi.RowHandle)); return; }
      if (!v.OptionsBehavior.Editable) return;
      if (hi.Column.RealColumnEdit is RepositoryItemCheckEdit ce && !ce.ReadOnly)
      {
        var value = v.GetRowCellValue(hi.RowHandle, hi.Column);
        v.SetRowCellValue(hi.RowHandle, hi.Column, !(value is bool b && b));
        return;
      }
      var mode = v.OptionsBehavior.EditorShowMode;
      if (mode == EditorShowMode.MouseDown || ((mode == EditorShowMode.Default || mode == EditorShowMode.MouseDownFocused) && wasFocused)) v.ShowEditor();
    }

    protected override bool OnMouseUp(MouseEventArgs ev)
    {
      var col = resizeColumn; resizeColumn = null;
      // A resize by the mouse changes the width of the column's band once it ends.
      if (col is BandedGrid.BandedGridColumn bc && bc.OwnerBand != null) (Grid as BandedGrid.BandedGridView)?.BandWidthChanged(bc.OwnerBand);
      if (base.OnMouseUp(ev) || col != null) return true;
      var v = Grid; var hi = v.CalcHitInfo(ev.Location);
      if (ev.Button == MouseButtons.Right)
      {
        var menu = new GridViewMenu();
        if (hi.InColumnPanel && hi.Column != null)
        {
          bool allow = v.OptionsCustomization.AllowSort && hi.Column.OptionsColumn.AllowSort;
          var c = hi.Column;
          menu.Items.Add(new DXMenuItem("Sort Ascending", (s, e) => { v.ClearSorting(); c.SortOrder = ColumnSortOrder.Ascending; }) { Enabled = allow });
          menu.Items.Add(new DXMenuItem("Sort Descending", (s, e) => { v.ClearSorting(); c.SortOrder = ColumnSortOrder.Descending; }) { Enabled = allow });
          menu.Items.Add(new DXMenuItem("Clear Sorting", (s, e) => c.SortOrder = ColumnSortOrder.None) { Enabled = allow && c.SortOrder != ColumnSortOrder.None });
        }
        v.ShowMenu(new GridMenuEventArgs(menu, hi, ev.Location));
        return true;
      }
      var pressed = pressedColumn; pressedColumn = null;
      if (ev.Button == MouseButtons.Left && pressed != null && hi.Code == HitCode.Column && hi.Column == pressed && v.OptionsCustomization.AllowSort && pressed.OptionsColumn.AllowSort)
      {
        var order = pressed.SortOrder == ColumnSortOrder.Ascending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
        v.BeginSort();
        if ((Control.ModifierKeys & Keys.Control) == 0) v.ClearSorting();
        pressed.SortOrder = order;
        v.EndSort();
      }
      if (ev.Button == MouseButtons.Left && hi.InRowCell && (v.OptionsBehavior.EditorShowMode == EditorShowMode.MouseUp || v.OptionsBehavior.EditorShowMode == EditorShowMode.Click)) v.ShowEditor();
      return false;
    }

    protected override bool OnMouseMove(MouseEventArgs ev)
    {
      if (resizeColumn != null) { resizeColumn.Width = resizeWidth + ev.X - resizeX; return true; }
      if (base.OnMouseMove(ev)) return true;
      var v = Grid; var hi = v.CalcHitInfo(ev.Location);
      if (v.GridControl != null) v.GridControl.Cursor = (hi.Code == HitCode.ColumnEdge || hi.Code == HitCode.BandEdge) && v.OptionsCustomization.AllowColumnResizing ? Cursors.VSplit : Cursors.Default;
      var hot = hi.InColumnPanel ? hi.Column : null;
      if (hot != v.ViewInfo.HotColumn) { v.ViewInfo.HotColumn = hot; v.Invalidate(); }
      return false;
    }

    protected override void OnDoubleClick(MouseEventArgs ev)
    {
      var hi = Grid.CalcHitInfo(ev.Location);
      if (hi.Code == HitCode.ColumnEdge) hi.Column.BestFit();
      base.OnDoubleClick(ev);
    }

    protected override void OnMouseLeave(EventArgs e)
    {
      base.OnMouseLeave(e);
      if (Grid.ViewInfo.HotColumn != null) { Grid.ViewInfo.HotColumn = null; Grid.Invalidate(); }
    }
  }
}

namespace DevExpress.XtraGrid.Views.BandedGrid.Handler
{
  public class BandedGridHandler : Grid.Handler.GridHandler { public BandedGridHandler(BandedGridView view) : base(view) { } }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
  internal enum HitCode { None, Row, RowCell, Column, ColumnEdge, ColumnPanel, GroupPanel, FilterPanel, RowIndicator, Footer, EmptyRow, Band, BandEdge, BandPanel, FilterButton, FilterClose }
  public enum GridHitTest { None, Row, RowCell, Column, ColumnEdge, ColumnPanel, GroupPanel, FilterPanel, RowIndicator, Footer, EmptyRow }

  public class GridHitInfo : BaseHitInfo
  {
    internal HitCode Code; internal GridColumn column; internal int rowHandle = GridControl.InvalidRowHandle; internal bool ExpandButton; internal GridColumn EdgeColumn;
    public virtual GridColumn Column => column;
    public virtual GridHitTest HitTest => Code == HitCode.FilterButton ? GridHitTest.Column : Code == HitCode.FilterClose ? GridHitTest.FilterPanel : Code > HitCode.EmptyRow ? GridHitTest.ColumnPanel : (GridHitTest)(int)Code;
    public virtual bool InColumnPanel => Code == HitCode.Column || Code == HitCode.ColumnEdge || Code == HitCode.ColumnPanel || Code == HitCode.FilterButton;
    public virtual bool InFilterPanel => Code == HitCode.FilterPanel || Code == HitCode.FilterClose;
    public virtual bool InGroupPanel => false;
    public virtual bool InRow => Code == HitCode.Row || Code == HitCode.RowCell || Code == HitCode.RowIndicator;
    public virtual bool InRowCell => Code == HitCode.RowCell;
    public virtual int RowHandle => rowHandle;
  }

  public class GridViewRects
  {
    public Rectangle Bounds, Client, Rows, ColumnPanel, FilterPanel, Footer;
    public int ColumnTotalWidth { get; internal set; }
    public int IndicatorWidth { get; internal set; }
    public int RowsTotalHeight { get; internal set; }
    internal Rectangle BandPanel;
  }

  public class GridRowInfo { public int RowHandle; public Rectangle Bounds; internal Rectangle DetailBounds; }
  public class GridRowInfoCollection : CollectionBase
  {
    internal void Add(GridRowInfo r) => InnerList.Add(r);
    internal GridRowInfo this[int index] => (GridRowInfo)InnerList[index];
  }

  public class GridCellInfo
  {
    public virtual Rectangle CellButtonRect { get; set; }
    internal Rectangle Bounds; internal GridColumn Column; internal int RowHandle;
  }

  public class GridColumnsInfo : CollectionBase
  {
    internal void Add(GridColumnInfoArgs ci) => InnerList.Add(ci);
    public virtual int ColumnsCount => Count;
    public GridColumnInfoArgs this[GridColumn column] => InnerList.Cast<GridColumnInfoArgs>().FirstOrDefault(c => c.Column == column);
    internal GridColumnInfoArgs this[int index] => (GridColumnInfoArgs)InnerList[index];
  }

  public class IndicatorObjectInfoArgs : StyleObjectInfoArgs
  {
    public object ImageCollection { get; set; }
    public int ImageIndex { get; set; } = -1;
    public bool IsRowIndicator { get; internal set; }
    internal int RowHandle = GridControl.InvalidRowHandle;
  }

  /// <summary>
  /// Layout of a grid view: band and column headers, the visible rows (from TopRowIndex), footer, filter panel
  /// and scroll bars. Columns go through CalcColumnInfo one after another, which subclasses may adjust.
  /// </summary>
  public class GridViewInfo : ColumnViewInfo
  {
    static ImageList indicatorImages;
    internal GridColumn HotColumn;
    internal int VisibleRowCount = 1, RowHeight = 16;
    readonly Dictionary<GridColumn, int> widths = new Dictionary<GridColumn, int>();

    public GridViewInfo(GridView view) : base(view) { }
    internal new GridView View => (GridView)base.View;
    public virtual GridColumnsInfo ColumnsInfo { get; private set; } = new GridColumnsInfo();
    public virtual int LevelIndent => View.IsDetailView ? View.LevelIndent : 0;
    public virtual GridViewRects ViewRects { get; } = new GridViewRects();
    public virtual GridRowInfoCollection RowsInfo { get; private set; } = new GridRowInfoCollection();
    public virtual GridPainter Painter { get; } = new GridPainter();
    public virtual GridFilterPanelInfoArgs FilterPanel { get; } = new GridFilterPanelInfoArgs();

    internal Font RowFont => View.Appearance.Row.FontOr(View.GridControl?.Font ?? Control.DefaultFont);
    internal Font HeaderFont => View.Appearance.HeaderPanel.FontOr(RowFont);
    protected virtual int CalcMinRowHeight() => RowFont.Height + 4;
    internal int HeaderHeight => View.ColumnPanelRowHeight > 0 ? View.ColumnPanelRowHeight : HeaderFont.Height + 8;
    internal int FooterHeight => View.FooterPanelHeight > 0 ? View.FooterPanelHeight : RowFont.Height + 8;
    internal virtual int BandPanelHeight => 0;
    internal static ImageList IndicatorImages
    {
      get
      {
        if (indicatorImages != null) return indicatorImages;
        var bmp = new Bitmap(7, 9);
        using (var g = Graphics.FromImage(bmp)) g.FillPolygon(Brushes.Black, new[] { new Point(1, 0), new Point(1, 8), new Point(5, 4) });
        indicatorImages = new ImageList { ImageSize = bmp.Size };
        indicatorImages.Images.Add(bmp);
        return indicatorImages;
      }
    }

    protected virtual void CalcColumnInfo(GridColumnInfoArgs ci, ref int lastLeft)
    {
      int w = widths.TryGetValue(ci.Column, out var x) ? x : ci.Column.Width;
      ci.Bounds = new Rectangle(lastLeft, ci.Bounds.Y, w, ci.Bounds.Height);
      lastLeft += w;
    }

    internal void Calc(Rectangle bounds)
    {
      var v = View; var o = v.OptionsView;
      Bounds = bounds; ViewRects.Bounds = bounds;
      int bw = v.BorderStyle == BorderStyles.NoBorder ? 0 : 1;
      var client = Rectangle.Inflate(bounds, -bw, -bw);
      ViewRects.Client = client;
      RowHeight = v.RowHeight > 0 ? v.RowHeight : CalcMinRowHeight();
      int ind = o.ShowIndicator ? 14 : 0;
      ViewRects.IndicatorWidth = ind;
      int filterH = v.HasFilter ? RowFont.Height + 10 : 0, footerH = o.ShowFooter ? FooterHeight : 0, bandH = BandPanelHeight, headerH = o.ShowColumnHeaders ? HeaderHeight : 0;
      var cols = v.OrderedVisibleColumns.ToList();
      int total = cols.Sum(c => c.Width);
      ViewRects.ColumnTotalWidth = total;
      var si = v.ScrollInfo;
      int rowsH = client.Height - filterH - footerH - bandH - headerH, availW = client.Width - ind;
      int rowCount = v.RowCount, detailH = v.Details.Values.Sum(d => DetailHeight(d));
      bool needV = rowCount * RowHeight + detailH > rowsH, needH = false;
      if (needV) availW -= si.VWidth;
      if (!o.ColumnAutoWidth && total > availW && v.HorzScrollVisibility != ScrollVisibility.Never) { needH = true; rowsH -= si.HHeight; if (!needV && rowCount * RowHeight + detailH > rowsH) { needV = true; availW -= si.VWidth; } }
      widths.Clear();
      if (o.ColumnAutoWidth && total > 0)
      {
        int left = availW;
        for (int i = 0; i < cols.Count; i++)
        {
          int w = i == cols.Count - 1 ? left : Math.Max(cols[i].MinWidth, (int)((long)cols[i].Width * availW / total));
          widths[cols[i]] = Math.Max(1, w); left -= w;
        }
      }
      int maxLeft = Math.Max(0, total - availW);
      if (v.LeftCoord > maxLeft) v.LeftCoord = maxLeft;
      int left0 = client.X + ind - (o.ColumnAutoWidth ? 0 : v.LeftCoord);
      int headerTop = client.Y + bandH;
      ViewRects.BandPanel = new Rectangle(client.X, client.Y, client.Width - (needV ? si.VWidth : 0), bandH);
      ViewRects.ColumnPanel = new Rectangle(client.X, headerTop, client.Width - (needV ? si.VWidth : 0), headerH);
      ColumnsInfo = new GridColumnsInfo();
      int lastLeft = left0;
      foreach (var c in cols)
      {
        var ci = new GridColumnInfoArgs(c) { Type = GridColumnInfoType.Column, Bounds = new Rectangle(lastLeft, headerTop, 0, headerH) };
        CalcColumnInfo(ci, ref lastLeft);
        ColumnsInfo.Add(ci);
      }
      CalcBands(left0);
      ViewRects.Rows = new Rectangle(client.X, headerTop + headerH, client.Width - (needV ? si.VWidth : 0), Math.Max(0, rowsH));
      VisibleRowCount = Math.Max(1, ViewRects.Rows.Height / Math.Max(1, RowHeight));
      if (v.TopRowIndex > Math.Max(0, rowCount - VisibleRowCount)) v.TopRowIndex = Math.Max(0, rowCount - VisibleRowCount);
      RowsInfo = new GridRowInfoCollection();
      int y = ViewRects.Rows.Top;
      for (int r = v.TopRowIndex; r < rowCount && y < ViewRects.Rows.Bottom; r++)
      {
        var ri = new GridRowInfo { RowHandle = r, Bounds = new Rectangle(client.X, y, ViewRects.Rows.Width, RowHeight) };
        y += RowHeight;
        if (v.Details.TryGetValue(r, out var d))
        {
          int h = DetailHeight(d), indent = v.LevelIndent;
          ri.DetailBounds = new Rectangle(client.X + indent, y, ViewRects.Rows.Width - indent, h);
          y += h;
        }
        RowsInfo.Add(ri);
      }
      ViewRects.RowsTotalHeight = rowCount * RowHeight;
      int bottom = ViewRects.Rows.Bottom + (needH ? si.HHeight : 0);
      ViewRects.Footer = new Rectangle(client.X, bottom, client.Width, footerH);
      ViewRects.FilterPanel = new Rectangle(client.X, bottom + footerH, client.Width, filterH);
      var fp = ViewRects.FilterPanel;
      FilterPanel.Bounds = fp;
      FilterPanel.CloseButtonInfo.Bounds = filterH == 0 ? Rectangle.Empty : new Rectangle(fp.X + 4, fp.Y + (fp.Height - 13) / 2, 13, 13);
      FilterPanel.ActiveButtonInfo.Bounds = filterH == 0 ? Rectangle.Empty : new Rectangle(fp.X + 22, fp.Y + (fp.Height - 13) / 2, 13, 13);
      FilterPanel.ActiveButtonInfo.State = ObjectState.Pressed;
      if (v.GridControl != null && !v.IsDetailView)
        si.Update(v.GridControl, needV, new Rectangle(client.Right - si.VWidth, headerTop, si.VWidth, headerH + rowsH), rowCount - 1, VisibleRowCount, v.TopRowIndex,
             needH, new Rectangle(client.X, ViewRects.Rows.Bottom, client.Width - (needV ? si.VWidth : 0), si.HHeight), total - 1, availW, v.LeftCoord);
    }

    int DetailHeight(BaseView d) => d is GridView g ? Math.Min(200, g.ViewInfo.CalcRealViewHeight(Rectangle.Empty)) : 0;
    internal virtual void CalcBands(int left0) { }

    /// <summary>Height that shows every row with headers, footer and filter panel.</summary>
    public virtual int CalcRealViewHeight(Rectangle viewRect)
    {
      var v = View; var o = v.OptionsView;
      int h = (v.BorderStyle == BorderStyles.NoBorder ? 0 : 2) + BandPanelHeight + (o.ShowColumnHeaders ? HeaderHeight : 0) + v.RowCount * (v.RowHeight > 0 ? v.RowHeight : CalcMinRowHeight())
         + (o.ShowFooter ? FooterHeight : 0) + (v.HasFilter ? RowFont.Height + 10 : 0);
      return h + (ViewRects.ColumnTotalWidth > ViewRects.Client.Width && !o.ColumnAutoWidth ? v.ScrollInfo.HHeight : 0);
    }

    internal virtual GridHitInfo CreateHitInfo() => new GridHitInfo();

    public virtual GridHitInfo CalcHitInfo(Point pt)
    {
      var hi = CreateHitInfo();
      var r = ViewRects;
      if (!r.Bounds.Contains(pt)) return hi;
      if (FilterPanel.CloseButtonInfo.Bounds.Contains(pt)) hi.Code = HitCode.FilterClose;
      else if (r.FilterPanel.Contains(pt)) hi.Code = HitCode.FilterPanel;
      else if (r.Footer.Contains(pt)) { hi.Code = HitCode.Footer; hi.column = ColumnAtX(pt.X); }
      else if (r.BandPanel.Contains(pt)) CalcBandHit(hi, pt);
      else if (r.ColumnPanel.Contains(pt))
      {
        hi.Code = HitCode.ColumnPanel;
        foreach (GridColumnInfoArgs ci in ColumnsInfo)
        {
          if (Math.Abs(pt.X - ci.Bounds.Right) <= 3) { hi.Code = HitCode.ColumnEdge; hi.column = ci.Column; break; }
          if (ci.Bounds.Contains(pt)) { hi.column = ci.Column; hi.Code = ci.FilterButtonBounds.Contains(pt) ? HitCode.FilterButton : HitCode.Column; break; }
        }
      }
      else if (r.Rows.Contains(pt))
      {
        hi.Code = HitCode.EmptyRow;
        foreach (GridRowInfo row in RowsInfo)
        {
          if (!row.Bounds.Contains(pt)) continue;
          hi.rowHandle = row.RowHandle;
          if (pt.X < r.Client.X + r.IndicatorWidth) { hi.Code = HitCode.RowIndicator; break; }
          hi.column = ColumnAtX(pt.X);
          hi.Code = hi.column == null ? HitCode.Row : HitCode.RowCell;
          if (hi.column != null && hi.column.VisibleIndex == 0) hi.ExpandButton = ExpandRect(row.RowHandle, row.Bounds, ColumnsInfo[hi.column].Bounds).Contains(pt);
          break;
        }
      }
      return hi;
    }

    internal virtual void CalcBandHit(GridHitInfo hi, Point pt) { }
    GridColumn ColumnAtX(int x) => ColumnsInfo.Cast<GridColumnInfoArgs>().FirstOrDefault(c => x >= c.Bounds.Left && x < c.Bounds.Right)?.Column;

    internal Rectangle ExpandRect(int rowHandle, Rectangle row, Rectangle col)
    {
      if (View.GetRelationCount(rowHandle) <= 0) return Rectangle.Empty;
      return new Rectangle(col.X + 2, row.Y + (row.Height - 9) / 2, 9, 9);
    }
  }
}

namespace DevExpress.XtraGrid.Drawing
{
  public enum GridColumnInfoType { Column, Indicator, EmptyColumn, BehindColumn }

  public class GridColumnInfoArgs : StyleObjectInfoArgs
  {
    internal GridColumnInfoArgs(GridColumn column) { Column = column; }
    public virtual GridColumn Column { get; }
    public virtual GridColumnInfoType Type { get; set; }
    internal string Caption;
    internal ColumnSortOrder SortOrder;
    internal Rectangle FilterButtonBounds;
    internal bool Filtered;
  }

  public class DrawElementInfoCollection : CollectionBase { }

  public class GridBandInfoArgs : GridColumnInfoArgs
  {
    internal GridBandInfoArgs(GridBand band) : base(null) { Band = band; Caption = band.Caption; }
    public virtual GridBand Band { get; }
    public virtual AppearanceObject BackAppearance { get; internal set; } = new AppearanceObject();
    public virtual Rectangle CaptionRect => Rectangle.Inflate(Bounds, -3, 0);
    public virtual DrawElementInfoCollection InnerElements { get; } = new DrawElementInfoCollection();
  }

  public class EditorButtonObjectInfoArgs : StyleObjectInfoArgs
  {
    public virtual void Assign(ObjectInfoArgs info) { Bounds = info.Bounds; State = info.State; }
  }

  public class GridFilterPanelInfoArgs : StyleObjectInfoArgs
  {
    public GridFilterPanelInfoArgs() { Appearance = new AppearanceObject(); }
    public EditorButtonObjectInfoArgs ActiveButtonInfo { get; } = new EditorButtonObjectInfoArgs();
    public EditorButtonObjectInfoArgs CloseButtonInfo { get; } = new EditorButtonObjectInfoArgs();
    public EditorButtonObjectInfoArgs CustomizeButtonInfo { get; } = new EditorButtonObjectInfoArgs();
    public EditorButtonObjectInfoArgs MRUButtonInfo { get; } = new EditorButtonObjectInfoArgs();
  }

  /// <summary>Draws the filter panel's buttons: the close button (a cross) and the active check box.</summary>
  public class GridFilterPanelPainter : ObjectPainter
  {
    readonly ObjectPainter check;
    public GridFilterPanelPainter(ObjectPainter buttonPainter, ObjectPainter checkPainter) { check = checkPainter; }
    public override void DrawObject(ObjectInfoArgs e)
    {
      var p = (GridFilterPanelInfoArgs)e;
      if (p.Appearance.Options.UseBackColor) p.Appearance.DrawBackground(p.Cache, p.Bounds);
      var c = p.CloseButtonInfo.Bounds;
      if (!c.IsEmpty) using (var pen = new Pen(SystemColors.ControlDarkDark, 2)) { e.Graphics.DrawLine(pen, c.Left + 2, c.Top + 2, c.Right - 3, c.Bottom - 3); e.Graphics.DrawLine(pen, c.Right - 3, c.Top + 2, c.Left + 2, c.Bottom - 3); }
      if (!p.ActiveButtonInfo.Bounds.IsEmpty) check?.DrawObject(new ObjectInfoArgs { Cache = p.Cache, Graphics = e.Graphics, Bounds = p.ActiveButtonInfo.Bounds, State = p.ActiveButtonInfo.State });
    }
  }

  /// <summary>Draws a header (column, band or indicator): background, border, caption, sort and filter glyphs.</summary>
  internal class HeaderPainter : ObjectPainter
  {
    public override void DrawObject(ObjectInfoArgs e)
    {
      var s = (StyleObjectInfoArgs)e; var a = s.Appearance; var r = s.Bounds;
      if (r.Width <= 0 || r.Height <= 0) return;
      if (a.BackColor.IsEmpty) e.Graphics.FillRectangle(SystemBrushes.Control, r); else a.DrawBackground(s.Cache, r);
      using (var pen = new Pen(a.BorderColor.IsEmpty ? SystemColors.ControlDark : a.BorderColor)) { e.Graphics.DrawLine(pen, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1); e.Graphics.DrawLine(pen, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1); }
      if (s is IndicatorObjectInfoArgs ind)
      {
        if (ind.ImageCollection is ImageList il && ind.ImageIndex >= 0 && ind.ImageIndex < il.Images.Count)
        { var img = il.Images[ind.ImageIndex]; e.Graphics.DrawImage(img, r.X + (r.Width - img.Width) / 2, r.Y + (r.Height - img.Height) / 2); }
        return;
      }
      var ci = s as GridColumnInfoArgs;
      if (ci == null) return;
      var text = new Rectangle(r.X + 3, r.Y, r.Width - 6, r.Height);
      if (ci.SortOrder != ColumnSortOrder.None)
      {
        text.Width -= 12;
        int x = (ci.FilterButtonBounds.IsEmpty ? r.Right : ci.FilterButtonBounds.Left) - 12, y = r.Y + r.Height / 2;
        var pts = ci.SortOrder == ColumnSortOrder.Ascending ? new[] { new Point(x, y + 2), new Point(x + 8, y + 2), new Point(x + 4, y - 3) } : new[] { new Point(x, y - 2), new Point(x + 8, y - 2), new Point(x + 4, y + 3) };
        e.Graphics.FillPolygon(SystemBrushes.ControlDarkDark, pts);
      }
      if (!ci.FilterButtonBounds.IsEmpty)
      {
        text.Width -= ci.FilterButtonBounds.Width;
        Skins.SkinElementPainter.Default.DrawObject(new ObjectInfoArgs { Graphics = e.Graphics, Bounds = Rectangle.Inflate(ci.FilterButtonBounds, -2, -3) });
      }
      using (var b = new SolidBrush(a.ForeOr(SystemColors.ControlText))) a.DrawString(s.Cache, ci.Caption, text, b);
    }
  }

  /// <summary>Draws the row indicator: header background and the focused-row glyph.</summary>
  internal class IndicatorPainter : HeaderPainter { }

  public class GridElementsPainter
  {
    public virtual ObjectPainter Column { get; } = new HeaderPainter();
    public virtual ObjectPainter Band { get; } = new HeaderPainter();
    internal ObjectPainter Indicator { get; } = new IndicatorPainter();
  }

  /// <summary>Paints a grid view from its view info, raising the custom-draw events on the way.</summary>
  public class GridPainter
  {
    public virtual GridElementsPainter ElementsPainter { get; } = new GridElementsPainter();

    internal void Draw(GridViewInfo vi, GraphicsCache cache)
    {
      var v = vi.View; var g = cache.Graphics; var r = vi.ViewRects;
      using (var b = new SolidBrush(v.Appearance.Empty.BackOr(v.GridControl?.BackColor ?? SystemColors.Window))) g.FillRectangle(b, vi.Bounds);
      var headerApp = v.Appearance.HeaderPanel;
      DrawBands(vi, cache);
      if (v.OptionsView.ShowColumnHeaders)
      {
        if (r.IndicatorWidth > 0) DrawIndicator(vi, cache, new Rectangle(r.Client.X, r.ColumnPanel.Y, r.IndicatorWidth, r.ColumnPanel.Height), GridControl.InvalidRowHandle, false);
        var clip = g.Clip; g.SetClip(new Rectangle(r.Client.X + r.IndicatorWidth, r.ColumnPanel.Y, r.ColumnPanel.Width - r.IndicatorWidth, r.ColumnPanel.Height));
        foreach (GridColumnInfoArgs ci in vi.ColumnsInfo)
        {
          var c = ci.Column;
          ci.Cache = cache;
          ci.Appearance = AppearanceObject.Combine(c.AppearanceHeader, headerApp);
          ci.Caption = c.ViewCaption; ci.SortOrder = c.SortOrder; ci.Filtered = c.FilterInfo?.Values != null;
          bool filterGlyph = v.OptionsCustomization.AllowFilter && (ci.Filtered || vi.HotColumn == c);
          ci.FilterButtonBounds = filterGlyph ? new Rectangle(ci.Bounds.Right - 16, ci.Bounds.Y, 14, ci.Bounds.Height) : Rectangle.Empty;
          ElementsPainter.Column.DrawObject(ci);
        }
        g.Clip = clip;
      }
      DrawRows(vi, cache);
      if (!r.Footer.IsEmpty) DrawFooter(vi, cache);
      if (!r.FilterPanel.IsEmpty)
      {
        var a = (AppearanceObject)v.Appearance.FilterPanel.Clone();
        var e = new CustomDrawObjectEventArgs(cache, r.FilterPanel, a, ElementsPainter.Column, vi.FilterPanel);
        v.DrawFilterPanel(e);
        if (!e.Handled)
        {
          if (a.BackColor.IsEmpty) g.FillRectangle(SystemBrushes.Control, r.FilterPanel); else a.DrawBackground(cache, r.FilterPanel);
          vi.FilterPanel.Cache = cache;
          new GridFilterPanelPainter(null, CheckPainterHelper.GetPainter(null)).DrawObject(vi.FilterPanel);
          a.DrawString(cache, v.FilterPanelText, new Rectangle(r.FilterPanel.X + 40, r.FilterPanel.Y, r.FilterPanel.Width - 40, r.FilterPanel.Height));
        }
      }
      if (v.BorderStyle != BorderStyles.NoBorder) XtraEditors.Draw.Border(g, r.Bounds, BorderStyles.Simple, headerApp.BorderColor);
    }

    internal virtual void DrawBands(GridViewInfo vi, GraphicsCache cache)
    {
      if (!(vi is BandedGridViewInfo bvi) || bvi.BandsInfo.Count == 0) return;
      var v = (BandedGridView)vi.View; var r = vi.ViewRects;
      if (r.IndicatorWidth > 0) DrawIndicator(vi, cache, new Rectangle(r.Client.X, r.BandPanel.Y, r.IndicatorWidth, r.BandPanel.Height), GridControl.InvalidRowHandle, false);
      var clip = cache.Graphics.Clip; cache.Graphics.SetClip(new Rectangle(r.BandPanel.X + r.IndicatorWidth, r.BandPanel.Y, r.BandPanel.Width - r.IndicatorWidth, r.BandPanel.Height));
      foreach (GridBandInfoArgs bi in bvi.BandsInfo)
      {
        bi.Cache = cache;
        bi.Appearance = AppearanceObject.Combine(bi.Band.AppearanceHeader, v.Appearance.BandPanel, v.Appearance.HeaderPanel);
        bi.BackAppearance = (AppearanceObject)bi.Appearance.Clone();
        var e = new BandHeaderCustomDrawEventArgs(cache, bi.Bounds, bi.Appearance, ElementsPainter.Band, bi);
        v.DrawBandHeader(e);
        if (!e.Handled) ElementsPainter.Band.DrawObject(bi);
      }
      cache.Graphics.Clip = clip;
    }

    void DrawIndicator(GridViewInfo vi, GraphicsCache cache, Rectangle bounds, int rowHandle, bool isRow)
    {
      var v = vi.View;
      var info = new IndicatorObjectInfoArgs
      {
        Cache = cache, Bounds = bounds, Appearance = (AppearanceObject)v.Appearance.HeaderPanel.Clone(), IsRowIndicator = isRow, RowHandle = rowHandle,
        ImageCollection = GridViewInfo.IndicatorImages, ImageIndex = isRow && rowHandle == v.FocusedRowHandle ? 0 : -1
      };
      var e = new RowIndicatorCustomDrawEventArgs(cache, bounds, info.Appearance, ElementsPainter.Indicator, info);
      v.DrawRowIndicator(e);
      if (!e.Handled) ElementsPainter.Indicator.DrawObject(info);
    }

    void DrawRows(GridViewInfo vi, GraphicsCache cache)
    {
      var v = vi.View; var g = cache.Graphics; var r = vi.ViewRects; var o = v.OptionsView;
      var horz = v.Appearance.HorzLine.BackOr(SystemColors.ControlLight); var vert = v.Appearance.VertLine.BackOr(SystemColors.ControlLight);
      var clip = g.Clip; g.SetClip(r.Rows);
      foreach (GridRowInfo row in vi.RowsInfo)
      {
        if (r.IndicatorWidth > 0) DrawIndicator(vi, cache, new Rectangle(row.Bounds.X, row.Bounds.Y, r.IndicatorWidth, row.Bounds.Height), row.RowHandle, true);
        foreach (GridColumnInfoArgs ci in vi.ColumnsInfo)
        {
          var c = ci.Column;
          var bounds = new Rectangle(ci.Bounds.X, row.Bounds.Y, ci.Bounds.Width, row.Bounds.Height);
          if (bounds.Right < r.Rows.Left + r.IndicatorWidth || bounds.Left > r.Rows.Right) continue;
          var a = v.CellAppearance(row.RowHandle, c, out var state);
          a = v.StyleCell(row.RowHandle, c, state, a);
          var value = v.GetRowCellValue(row.RowHandle, c);
          var text = v.GetDisplayText(row.RowHandle, c, value);
          var cell = new GridCellInfo { Bounds = bounds, Column = c, RowHandle = row.RowHandle, CellButtonRect = c.VisibleIndex == 0 ? vi.ExpandRect(row.RowHandle, row.Bounds, ci.Bounds) : Rectangle.Empty };
          var e = new RowCellCustomDrawEventArgs(cache, bounds, a, row.RowHandle, c, value, text, cell);
          v.DrawCell(e);
          if (e.Handled) continue;
          a.DrawBackground(cache, bounds);
          var textRect = new Rectangle(bounds.X + 2, bounds.Y, bounds.Width - 4, bounds.Height);
          if (!cell.CellButtonRect.IsEmpty)
          {
            var br = cell.CellButtonRect;
            g.FillRectangle(SystemBrushes.Window, br); g.DrawRectangle(SystemPens.ControlDark, br);
            g.DrawLine(SystemPens.ControlText, br.X + 2, br.Y + 4, br.Right - 2, br.Y + 4);
            if (!v.GetMasterRowExpanded(row.RowHandle)) g.DrawLine(SystemPens.ControlText, br.X + 4, br.Y + 2, br.X + 4, br.Bottom - 2);
            textRect.X += 12; textRect.Width -= 12;
          }
          if (c.RealColumnEdit is RepositoryItemCheckEdit)
            ControlPaint.DrawCheckBox(g, new Rectangle(bounds.X + (bounds.Width - 13) / 2, bounds.Y + (bounds.Height - 13) / 2, 13, 13), (value is bool b && b ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat);
          else
          {
            if ((v.ShowButtonMode == ShowButtonModeEnum.ShowAlways || o.ShowButtonMode == ShowButtonModeEnum.ShowAlways) && c.ColumnEdit is RepositoryItemPopupBase)
            { var btn = new Rectangle(bounds.Right - 16, bounds.Y + 1, 15, bounds.Height - 2); XtraEditors.Draw.Button(g, btn, new AppearanceObject(), false, false, LookAndFeel.LookAndFeelStyle.Flat); XtraEditors.Draw.Arrow(g, btn, ScrollButton.Down, SystemColors.ControlText); textRect.Width -= 16; }
            using (var brush = new SolidBrush(a.ForeOr(SystemColors.WindowText))) a.DrawString(cache, e.DisplayText, textRect, brush);
          }
          if (state.HasFlag(GridRowCellState.FocusedCell) && state.HasFlag(GridRowCellState.GridFocused) && v.FocusRectStyle == DrawFocusRectStyle.CellFocus)
            ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(bounds, -1, -1));
          if (o.ShowVertLines) using (var p = new Pen(vert)) g.DrawLine(p, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
        }
        if (o.ShowHorzLines) using (var p = new Pen(horz)) g.DrawLine(p, row.Bounds.Left + r.IndicatorWidth, row.Bounds.Bottom - 1, row.Bounds.Right, row.Bounds.Bottom - 1);
        if (!row.DetailBounds.IsEmpty && v.Details.TryGetValue(row.RowHandle, out var detail)) { g.Clip = new Region(Rectangle.Intersect(r.Rows, row.DetailBounds)); detail.Draw(g, row.DetailBounds); g.SetClip(r.Rows); }
      }
      g.Clip = clip;
    }

    void DrawFooter(GridViewInfo vi, GraphicsCache cache)
    {
      var v = vi.View; var r = vi.ViewRects.Footer;
      var a = AppearanceObject.Combine(v.Appearance.FooterPanel, v.Appearance.HeaderPanel);
      var e = new RowObjectCustomDrawEventArgs(cache, r, a, ElementsPainter.Column, new StyleObjectInfoArgs(cache, r, a), GridControl.InvalidRowHandle);
      v.DrawFooter(e);
      if (!e.Handled) { if (a.BackColor.IsEmpty) cache.Graphics.FillRectangle(SystemBrushes.Control, r); else a.DrawBackground(cache, r); }
      foreach (GridColumnInfoArgs ci in vi.ColumnsInfo)
      {
        var text = v.SummaryText(ci.Column);
        if (text == null) continue;
        var cr = new Rectangle(ci.Bounds.X + 1, r.Y + 2, ci.Bounds.Width - 2, Math.Min(r.Height - 4, vi.RowHeight));
        var ca = AppearanceObject.Combine(ci.Column.AppearanceCell, v.Appearance.FooterPanel);
        ca.Font = ca.FontOr(vi.RowFont);
        var fe = new FooterCellCustomDrawEventArgs(cache, cr, ca);
        v.DrawFooterCell(fe);
        if (fe.Handled) continue;
        cache.Graphics.DrawRectangle(SystemPens.ControlDark, cr.X, cr.Y, cr.Width - 1, cr.Height - 1);
        using (var b = new SolidBrush(ca.ForeOr(SystemColors.ControlText))) ca.DrawString(cache, text, Rectangle.Inflate(cr, -2, 0), b);
      }
    }
  }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
  public class BandedGridOptionsView : GridOptionsView { public virtual bool ShowBands { get; set; } = true; }

  /// <summary>A band: a caption over its columns (or child bands); its width is theirs.</summary>
  public class GridBand : System.ComponentModel.Component
  {
    string caption = ""; bool visible = true;
    internal BandedGridView View; internal GridBand Parent;
    public GridBand() { Children = new GridBandCollection(null, this); AppearanceHeader.Changed += (s, e) => View?.Invalidate(); }
    public virtual int BandLevel => Parent == null ? 0 : Parent.BandLevel + 1;
    public virtual AppearanceObjectEx AppearanceHeader { get; } = new AppearanceObjectEx();
    public virtual string Caption { get => caption; set { if (caption == (value ?? "")) return; caption = value ?? ""; View?.Invalidate(); } }
    public virtual GridBandCollection Children { get; }
    public virtual BandedGridColumnReadOnlyCollection Columns => new BandedGridColumnReadOnlyCollection(View == null ? new BandedGridColumn[0] : View.BandColumns(this));
    public virtual FixedStyle Fixed { get; set; }
    public virtual StringAlignment ImageAlignment { get; set; }
    public virtual int ImageIndex { get; set; } = -1;
    public virtual int Index => Parent != null ? Parent.Children.IndexOf(this) : View?.Bands.IndexOf(this) ?? -1;
    public virtual int MinWidth { get; set; } = 20;
    public virtual string Name { get; set; }
    public virtual GridBand ParentBand => Parent;
    public virtual bool Visible { get => visible; set { visible = value; View?.LayoutChanged(); } }
    internal IEnumerable<BandedGridColumn> AllColumns => Children.Count > 0 ? Children.Cast<GridBand>().Where(b => b.Visible).SelectMany(b => b.AllColumns) : (View?.BandColumns(this) ?? Enumerable.Empty<BandedGridColumn>());

    /// <summary>The sum of the band's column widths; setting it scales them.</summary>
    public virtual int Width
    {
      get => Math.Max(MinWidth, AllColumns.Sum(c => c.Width));
      set
      {
        var cols = AllColumns.ToList(); int total = cols.Sum(c => c.Width);
        if (cols.Count == 0 || total == 0) return;
        int target = Math.Max(MinWidth, value), left = target;
        for (int i = 0; i < cols.Count; i++) { int w = i == cols.Count - 1 ? left : cols[i].Width * target / total; cols[i].SetWidthCore(w); left -= w; }
        View?.BandWidthChanged(this);
      }
    }
  }

  public class GridBandCollection : CollectionBase
  {
    internal BandedGridView View; readonly GridBand owner;
    internal GridBandCollection(BandedGridView view, GridBand owner) { View = view; this.owner = owner; }
    public GridBand this[int index] => (GridBand)List[index];
    public GridBand this[string name] => List.Cast<GridBand>().FirstOrDefault(b => b.Name == name);
    public bool Contains(GridBand band) => List.Contains(band);
    internal int IndexOf(GridBand band) => List.IndexOf(band);
    public int VisibleBandCount => List.Cast<GridBand>().Count(b => b.Visible);
    public void Add(GridBand band) => List.Add(band);
    public void AddRange(GridBand[] bands) { foreach (var b in bands) List.Add(b); }
    internal BandedGridView OwnerView => View ?? owner?.View;
    protected override void OnInsertComplete(int index, object value) { var b = (GridBand)value; b.Parent = owner; SetView(b, OwnerView); OwnerView?.LayoutChanged(); }
    internal static void SetView(GridBand b, BandedGridView v) { b.View = v; b.Children.View = v; foreach (GridBand c in b.Children) SetView(c, v); }
  }

  public class BandedGridColumn : GridColumn
  {
    GridBand band;
    public virtual GridBand OwnerBand { get => band; set { band = value; View?.LayoutChanged(); } }
  }

  public class BandedGridColumnCollection : GridColumnCollection
  {
    internal BandedGridColumnCollection(ColumnView view) : base(view) { }
    public new BandedGridColumn this[int index] => (BandedGridColumn)base[index];
    public new BandedGridColumn this[string fieldName] => (BandedGridColumn)ColumnByFieldName(fieldName);
  }

  public class BandedGridColumnReadOnlyCollection : CollectionBase
  {
    internal BandedGridColumnReadOnlyCollection(IEnumerable<BandedGridColumn> columns) { foreach (var c in columns) InnerList.Add(c); }
    public BandedGridColumn this[int index] => (BandedGridColumn)InnerList[index];
  }

  public class BandHeaderCustomDrawEventArgs : CustomDrawObjectEventArgs
  {
    internal BandHeaderCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, ObjectPainter painter, GridBandInfoArgs info)
      : base(cache, bounds, appearance, painter, info) { }
    public GridBand Band => Info.Band;
    public new GridBandInfoArgs Info => (GridBandInfoArgs)base.Info;
  }
  public delegate void BandHeaderCustomDrawEventHandler(object sender, BandHeaderCustomDrawEventArgs e);

  /// <summary>Grid view whose columns sit under bands; band headers are drawn through RaiseCustomDrawBandHeader.</summary>
  public class BandedGridView : GridView
  {
    static readonly object bandHeader = new object();
    public BandedGridView() : this(null) { }
    public BandedGridView(GridControl ownerGrid) : base(ownerGrid) { Bands = new GridBandCollection(this, null); }
    protected override string ViewName => "BandedGridView";
    internal override Registrator.BaseInfoRegistrator DefaultRegistrator => new Registrator.BandedGridInfoRegistrator();
    internal override GridColumnCollection CreateColumns() => new BandedGridColumnCollection(this);
    public virtual GridBandCollection Bands { get; }
    public new virtual BandedGridColumnCollection Columns => (BandedGridColumnCollection)base.Columns;
    public new virtual BandedGridOptionsView OptionsView => base.OptionsView as BandedGridOptionsView;
    protected override ColumnViewOptionsView CreateOptionsView() => new BandedGridOptionsView();
    public virtual void RefreshBandList() => LayoutChanged();
    public new virtual BandedGridViewInfo GetViewInfo() => (BandedGridViewInfo)base.GetViewInfo();
    public new virtual BandedGridHitInfo CalcHitInfo(Point pt) => (BandedGridHitInfo)base.CalcHitInfo(pt);
    protected virtual void OnBandWidthChanged(GridBand band) => LayoutChanged();
    internal void BandWidthChanged(GridBand band) => OnBandWidthChanged(band);
    internal override void DrawBandHeader(EventArgs e) => RaiseCustomDrawBandHeader(e);
    protected virtual void RaiseCustomDrawBandHeader(EventArgs e) => (Events[bandHeader] as BandHeaderCustomDrawEventHandler)?.Invoke(this, (BandHeaderCustomDrawEventArgs)e);
    public event BandHeaderCustomDrawEventHandler CustomDrawBandHeader { add => Events.AddHandler(bandHeader, value); remove => Events.RemoveHandler(bandHeader, value); }

    internal IEnumerable<BandedGridColumn> BandColumns(GridBand band) => base.OrderedVisibleColumns.OfType<BandedGridColumn>().Where(c => c.OwnerBand == band);
    internal IEnumerable<GridBand> VisibleLeafBands(IEnumerable<GridBand> bands) => bands.Where(b => b.Visible).SelectMany(b => b.Children.Count > 0 ? VisibleLeafBands(b.Children.Cast<GridBand>()) : new[] { b });
    internal override IEnumerable<GridColumn> OrderedVisibleColumns
      => Bands.Count == 0 ? base.OrderedVisibleColumns : VisibleLeafBands(Bands.Cast<GridBand>()).SelectMany(BandColumns);
  }
}

namespace DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
{
  public enum BandedGridHitTest { None, Row, RowCell, Column, ColumnEdge, ColumnPanel, GroupPanel, FilterPanel, RowIndicator, Footer, EmptyRow, Band, BandEdge, BandPanel }
  public class BandPositionInfo { }

  public class BandedGridHitInfo : GridHitInfo
  {
    internal GridBand band;
    public virtual GridBand Band => band;
    public virtual bool InBandPanel => Code == HitCode.Band || Code == HitCode.BandEdge || Code == HitCode.BandPanel;
    public new virtual BandedGridHitTest HitTest => Code == HitCode.FilterButton ? BandedGridHitTest.Column : Code == HitCode.FilterClose ? BandedGridHitTest.FilterPanel : (BandedGridHitTest)(int)Code;
  }

  public class GridBandInfoCollection : CollectionBase
  {
    internal void Add(GridBandInfoArgs bi) => InnerList.Add(bi);
    public GridBandInfoArgs this[GridBand band] => InnerList.Cast<GridBandInfoArgs>().FirstOrDefault(b => b.Band == band);
    internal GridBandInfoArgs this[int index] => (GridBandInfoArgs)InnerList[index];
  }

  /// <summary>Layout of a banded view: band rows above the column headers, each band spanning its columns.</summary>
  public class BandedGridViewInfo : GridViewInfo
  {
    public BandedGridViewInfo(BandedGridView view) : base(view) { }
    public new virtual BandedGridView View => (BandedGridView)base.View;
    public virtual int BandRowHeight => HeaderFont.Height + 8;
    public virtual GridBandInfoCollection BandsInfo { get; private set; } = new GridBandInfoCollection();
    int Levels(IEnumerable<GridBand> bands) => bands.Where(b => b.Visible).Select(b => 1 + Levels(b.Children.Cast<GridBand>())).DefaultIfEmpty(0).Max();
    internal override int BandPanelHeight => View.OptionsView.ShowBands && View.Bands.Count > 0 ? Levels(View.Bands.Cast<GridBand>()) * BandRowHeight : 0;

    protected virtual void CalcBandInfo(GridBandInfoArgs bi, ref int lastLeft, int rows, BandPositionInfo posInfo)
    {
      bi.Bounds = new Rectangle(lastLeft, bi.Bounds.Y, bi.Bounds.Width, rows * BandRowHeight);
      lastLeft += bi.Bounds.Width;
    }

    internal override void CalcBands(int left0)
    {
      BandsInfo = new GridBandInfoCollection();
      if (BandPanelHeight == 0) return;
      int levels = Levels(View.Bands.Cast<GridBand>());
      void Calc(IEnumerable<GridBand> bands, int level)
      {
        foreach (var b in bands.Where(x => x.Visible))
        {
          var cols = b.AllColumns.Select(c => ColumnsInfo[c]).Where(c => c != null).ToList();
          if (cols.Count == 0) continue;
          int left = cols.Min(c => c.Bounds.Left), right = cols.Max(c => c.Bounds.Right);
          bool leaf = b.Children.VisibleBandCount == 0;
          var bi = new GridBandInfoArgs(b) { Type = GridColumnInfoType.Column, Bounds = new Rectangle(left, ViewRects.BandPanel.Y + level * BandRowHeight, right - left, BandRowHeight) };
          int lastLeft = left;
          CalcBandInfo(bi, ref lastLeft, leaf ? levels - level : 1, new BandPositionInfo());
          BandsInfo.Add(bi);
          Calc(b.Children.Cast<GridBand>(), level + 1);
        }
      }
      Calc(View.Bands.Cast<GridBand>(), 0);
    }

    internal override GridHitInfo CreateHitInfo() => new BandedGridHitInfo();
    internal override void CalcBandHit(GridHitInfo hi, Point pt)
    {
      hi.Code = HitCode.BandPanel;
      foreach (GridBandInfoArgs bi in BandsInfo)
      {
        if (Math.Abs(pt.X - bi.Bounds.Right) <= 3 && pt.Y >= bi.Bounds.Top && pt.Y < bi.Bounds.Bottom) { hi.Code = HitCode.BandEdge; ((BandedGridHitInfo)hi).band = bi.Band; hi.EdgeColumn = bi.Band.AllColumns.LastOrDefault(); return; }
        if (bi.Bounds.Contains(pt)) { hi.Code = HitCode.Band; ((BandedGridHitInfo)hi).band = bi.Band; }
      }
    }
  }
}

namespace DevExpress.XtraGrid.Registrator
{
  /// <summary>Makes a view type by name, with its view info and handler.</summary>
  public class BaseInfoRegistrator
  {
    public virtual string ViewName => "BaseView";
    public virtual BaseView CreateView(GridControl grid) => new BaseView { GridControl = grid };
    public virtual BaseViewInfo CreateViewInfo(BaseView view) => new BaseViewInfo(view);
    public virtual BaseViewHandler CreateHandler(BaseView view) => new BaseViewHandler(view);
    internal virtual bool Fits(BaseView view) => true;
  }
  public class GridInfoRegistrator : BaseInfoRegistrator
  {
    public override string ViewName => "GridView";
    public override BaseView CreateView(GridControl grid) => new GridView(grid);
    public override BaseViewInfo CreateViewInfo(BaseView view) => new GridViewInfo((GridView)view);
    public override BaseViewHandler CreateHandler(BaseView view) => new Views.Grid.Handler.GridHandler((GridView)view);
    internal override bool Fits(BaseView view) => view is GridView;
  }
  public class BandedGridInfoRegistrator : GridInfoRegistrator
  {
    public override string ViewName => "BandedGridView";
    public override BaseView CreateView(GridControl grid) => new BandedGridView(grid);
    public override BaseViewInfo CreateViewInfo(BaseView view) => new BandedGridViewInfo((BandedGridView)view);
    public override BaseViewHandler CreateHandler(BaseView view) => new Views.BandedGrid.Handler.BandedGridHandler((BandedGridView)view);
    internal override bool Fits(BaseView view) => view is BandedGridView;
  }
  public class InfoCollection : CollectionBase
  {
    public void Add(BaseInfoRegistrator registrator)
    {
      var old = this[registrator.ViewName];
      if (old != null) List.Remove(old);
      List.Add(registrator);
    }
    internal BaseInfoRegistrator this[string viewName] => List.Cast<BaseInfoRegistrator>().FirstOrDefault(r => r.ViewName == viewName);
  }
}

namespace DevExpress.XtraGrid.Scrolling
{
  /// <summary>The grid's two scroll bars, built by CreateHScroll/CreateVScroll and placed by the view's layout.</summary>
  public class ScrollInfo
  {
    HCrkScrollBar h; VCrkScrollBar v;
    bool hVisible, vVisible; Rectangle hRect, vRect;
    public ScrollInfo(BaseView view) { View = view; }
    internal BaseView View { get; }
    internal HCrkScrollBar HScroll => h ?? (h = CreateHScroll());
    internal VCrkScrollBar VScroll => v ?? (v = CreateVScroll());
    protected virtual HCrkScrollBar CreateHScroll() => new HCrkScrollBar(this);
    protected virtual VCrkScrollBar CreateVScroll() => new VCrkScrollBar(this);
    public virtual bool HScrollVisible => hVisible;
    public virtual bool VScrollVisible => vVisible;
    public virtual Rectangle HScrollRect => hRect;
    public virtual Rectangle VScrollRect => vRect;
    internal int VWidth => SystemInformation.VerticalScrollBarWidth;
    internal int HHeight => SystemInformation.HorizontalScrollBarHeight;

    internal void Update(GridControl grid, bool showV, Rectangle vBounds, int vMax, int vPage, int vValue, bool showH, Rectangle hBounds, int hMax, int hPage, int hValue)
    {
      vVisible = showV; hVisible = showH; vRect = showV ? vBounds : Rectangle.Empty; hRect = showH ? hBounds : Rectangle.Empty;
      foreach (var (bar, show, bounds, max, page, value) in new (XtraEditors.ScrollBarBase, bool, Rectangle, int, int, int)[] { (VScroll, showV, vBounds, vMax, vPage, vValue), (HScroll, showH, hBounds, hMax, hPage, hValue) })
      {
        if (bar.Parent != grid) grid.Controls.Add(bar);
        bar.SetRange(0, Math.Max(0, max), Math.Max(1, page), value);
        if (bar.Bounds != bounds) bar.Bounds = bounds;
        // Mono paints the grid at once when a child hides; under an update lock that paint waits for the message loop, as the grid's other changes do.
        if (bar.Visible != show) { grid.BeginUpdate(); bar.Visible = show; grid.EndUpdate(); }
      }
    }
    internal void Detach() { h?.Parent?.Controls.Remove(h); v?.Parent?.Controls.Remove(v); }
  }

  public class HCrkScrollBar : XtraEditors.HScrollBar
  {
    public HCrkScrollBar(ScrollInfo scrollInfo) { Visible = false; ValueChanged += (s, e) => { if (scrollInfo.View is GridView g) g.LeftCoord = Value; }; }
  }

  public class VCrkScrollBar : XtraEditors.VScrollBar
  {
    public VCrkScrollBar(ScrollInfo scrollInfo) { Visible = false; ValueChanged += (s, e) => { if (scrollInfo.View is GridView g) g.TopRowIndex = Value; }; }
  }
}

namespace DevExpress.XtraGrid.Menu { public class GridViewMenu : DXPopupMenu { } }
namespace DevExpress.XtraGrid.StyleFormatConditions { public class StyleFormatCondition { } }

namespace DevExpress.XtraGrid.FilterEditor
{
  public class FilterBuilder : Form { }
}

namespace DevExpress.XtraGrid.Columns
{
  /// <summary>
  /// Checked filter popup of a column: its repository item (CreateRepositoryItem) makes a filter combo box whose
  /// drop-down lists the column's distinct values with check boxes; OK filters the view to the checked values.
  /// </summary>
  public class CheckedColumnFilterPopup
  {
    readonly ColumnView view; readonly Control owner;
    internal GridColumn Column { get; }
    internal RepositoryItemPopupBase Item { get; private set; }

    public CheckedColumnFilterPopup(ColumnView view, GridColumn column, Control ownerControl, object creator) { this.view = view; Column = column; owner = ownerControl; }
    protected virtual RepositoryItemPopupBase CreateRepositoryItem() => new Views.Base.CheckedColumnFilterPopup.RepositoryItemFilterComboBox();

    internal void Show()
    {
      Item = CreateRepositoryItem();
      var values = view.DistinctValues(Column);
      if (Item is Views.Base.CheckedColumnFilterPopup.RepositoryItemFilterComboBox fi) fi.FilterValues = values;
      view.OnFilterPopup(this);
      var edit = (PopupContainerEdit)Item.CreateEditor();
      edit.Properties.Assign(Item);
      var filterValues = (edit.Properties as Views.Base.CheckedColumnFilterPopup.RepositoryItemFilterComboBox)?.FilterValues as object[];
      if (filterValues == null && edit.Properties is Views.Base.CheckedColumnFilterPopup.RepositoryItemFilterComboBox efi) efi.FilterValues = values;
      edit.EditValue = Column.FilterInfo?.Values ?? values;
      var ci = ((GridView)view).ViewInfo.ColumnsInfo[Column];
      edit.Bounds = ci == null ? new Rectangle(0, 0, 150, 0) : new Rectangle(ci.Bounds.X, ci.Bounds.Y, Math.Max(150, ci.Bounds.Width), ci.Bounds.Height);
      edit.Visible = false;
      owner.Controls.Add(edit);
      edit.EditValueChanged += (s, e) => view.ApplyColumnFilter(Column, edit.EditValue is object[] v && v.Length < values.Length ? v : null);
      edit.PopupClosedHook = () => { owner.Controls.Remove(edit); edit.Dispose(); };
      edit.ShowPopup();
      (Item as RepositoryItemCheckedComboBoxEdit)?.RaisePopup(edit);
      if (!edit.IsPopupOpen) edit.PopupClosedHook();
    }

    /// <summary>Drop-down of the filter combo box: its check list with OK and Cancel buttons.</summary>
    public class FilterCheckedPopupContainerForm : PopupContainerForm
    {
      public FilterCheckedPopupContainerForm(PopupContainerEdit ownerEdit) : base(ownerEdit)
      {
        OkButton = new SimpleButton { Text = Localizer.Active.GetLocalizedString(StringId.FilterOk) };
        CloseButton = new SimpleButton { Text = Localizer.Active.GetLocalizedString(StringId.FilterCancel) };
        OkButton.Click += (s, e) => ClosePopup(true);
        CloseButton.Click += (s, e) => ClosePopup(false);
        Controls.Add(OkButton); Controls.Add(CloseButton);
      }
      protected SimpleButton OkButton { get; }
      protected SimpleButton CloseButton { get; }
      internal override int ExtraHeight => 30;
      protected override void OnLayout(LayoutEventArgs e)
      {
        base.OnLayout(e);
        CloseButton.Bounds = new Rectangle(ClientSize.Width - 70, ClientSize.Height - 27, 64, 23);
        OkButton.Bounds = new Rectangle(ClientSize.Width - 140, ClientSize.Height - 27, 64, 23);
      }
      internal override void AcceptValue()
      {
        var list = Content.Controls.OfType<CheckedListBoxControl>().FirstOrDefault();
        if (list != null) OwnerEdit.EditValue = list.ItemList.Cast<object>().Where(list.Checked.Contains).ToArray();
      }
    }
  }
}

namespace DevExpress.XtraGrid.Views.Base.CheckedColumnFilterPopup
{
  /// <summary>Filter values of a column (FilterValues) for the checked filter drop-down.</summary>
  public class RepositoryItemFilterComboBox : RepositoryItemCheckedComboBoxEdit
  {
    public virtual object FilterValues { get; set; }
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemFilterComboBox f && f.FilterValues != null) FilterValues = f.FilterValues;
    }
  }

  /// <summary>Popup edit whose drop-down (CreatePopupCheckListControl) checks the filter values; EditValue holds the checked ones.</summary>
  public class FilterComboBox : PopupContainerEdit
  {
    public new virtual RepositoryItemFilterComboBox Properties => (RepositoryItemFilterComboBox)base.Properties;

    protected virtual PopupContainerControl CreatePopupCheckListControl()
    {
      var panel = new PopupContainerControl { Size = new Size(Math.Max(150, Width), 180), BorderStyle = BorderStyles.NoBorder };
      var list = new CheckedListBoxControl { Dock = DockStyle.Fill };
      var values = (Properties.FilterValues as object[]) ?? new object[0];
      list.SetItems(values);
      foreach (var v in (EditValue as object[]) ?? values) list.Checked.Add(v);
      panel.Controls.Add(list);
      return panel;
    }

    public override void ShowPopup()
    {
      Properties.PopupControl = CreatePopupCheckListControl();
      base.ShowPopup();
    }

    protected override PopupBaseForm CreatePopupForm() => Properties.PopupControl == null ? null : new Columns.CheckedColumnFilterPopup.FilterCheckedPopupContainerForm(this);
  }
}
