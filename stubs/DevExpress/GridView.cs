// Stand-in for the DevExpress WinForms suite (grid view): only the members the project's files use,
// written from their callers. Each cell's style, text and drawing pass through the Raise* methods.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Controls;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Menu;
using DevExpress.XtraGrid.Registrator;
using DevExpress.XtraGrid.Scrolling;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid.Views.Grid
{
  public enum DetailExpandButtonMode { Default, AlwaysEnabled, CheckDefaultDetail, CheckAllDetails }
  public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }

  public class GridViewAppearances
  {
    internal GridViewAppearances(Action changed)
    {
      foreach (var a in All) a.Changed += (s, e) => changed();
    }
    internal IEnumerable<AppearanceObject> All => new[] { Empty, Row, EvenRow, OddRow, HeaderPanel, FocusedRow, FocusedCell, FooterPanel, HorzLine, VertLine, FilterPanel, BandPanel };
    public AppearanceObject Empty { get; } = new AppearanceObject();
    public AppearanceObject Row { get; } = new AppearanceObject();
    public AppearanceObject EvenRow { get; } = new AppearanceObject();
    public AppearanceObject OddRow { get; } = new AppearanceObject();
    public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
    public AppearanceObject FocusedRow { get; } = new AppearanceObject();
    public AppearanceObject FocusedCell { get; } = new AppearanceObject();
    public AppearanceObject FooterPanel { get; } = new AppearanceObject();
    public AppearanceObject HorzLine { get; } = new AppearanceObject();
    public AppearanceObject VertLine { get; } = new AppearanceObject();
    public AppearanceObject FilterPanel { get; } = new AppearanceObject();
    public AppearanceObject BandPanel { get; } = new AppearanceObject();
  }

  public class GridOptionsView : ColumnViewOptionsView
  {
    public virtual bool ShowGroupPanel { get; set; } = true;
    public virtual bool ShowIndicator { get; set; } = true;
    public virtual bool ShowColumnHeaders { get; set; } = true;
    public virtual bool ShowHorzLines { get; set; } = true;
    public virtual bool ShowVertLines { get; set; } = true;
    public virtual bool EnableAppearanceEvenRow { get; set; }
    public virtual bool EnableAppearanceOddRow { get; set; }
    public virtual bool ColumnAutoWidth { get; set; } = true;
    public virtual bool RowAutoHeight { get; set; }
    public virtual ShowButtonModeEnum ShowButtonMode { get; set; }
  }
  public class GridOptionsBehavior : ColumnViewOptionsBehavior { }
  public class GridOptionsSelection : ColumnViewOptionsSelection { public virtual bool UseIndicatorForSelection { get; set; } = true; }
  public class GridOptionsFilter : ColumnViewOptionsFilter { }
  public class GridOptionsCustomization : BaseOptions
  {
    public virtual bool AllowColumnMoving { get; set; } = true;
    public virtual bool AllowColumnResizing { get; set; } = true;
    public virtual bool AllowFilter { get; set; } = true;
    public virtual bool AllowGroup { get; set; } = true;
    public virtual bool AllowQuickHideColumns { get; set; } = true;
    public virtual bool AllowSort { get; set; } = true;
  }
  public class GridOptionsDetail : BaseOptions
  {
    public virtual bool ShowDetailTabs { get; set; } = true;
    public virtual DetailExpandButtonMode SmartDetailExpandButtonMode { get; set; }
  }

  /// <summary>
  /// Grid view: rows and columns of the data source drawn by its view info and painter. Per cell the view
  /// composes the appearance, lets RaiseGetRowCellStyle, RaiseCustomColumnDisplayText and RaiseCustomDrawCell
  /// change it, then draws what they left. Scroll bars come from ScrollInfo (CreateScrollInfo).
  /// </summary>
  public class GridView : ColumnView
  {
    int topRow, leftCoord, columnPanelRowHeight = -1, footerHeight = -1, rowHeight = -1;
    ScrollInfo scrollInfo;
    readonly HashSet<int> expanded = new HashSet<int>();
    internal readonly Dictionary<int, BaseView> Details = new Dictionary<int, BaseView>();

    public GridView() : this(null) { }
    public GridView(GridControl ownerGrid)
    {
      Appearance = new GridViewAppearances(Invalidate);
      if (ownerGrid != null) GridControl = ownerGrid;
    }

    protected override string ViewName => "GridView";
    internal override BaseInfoRegistrator DefaultRegistrator => new GridInfoRegistrator();
    public virtual GridViewAppearances Appearance { get; }
    public new virtual GridOptionsView OptionsView => (GridOptionsView)base.OptionsView;
    protected override ColumnViewOptionsView CreateOptionsView() => new GridOptionsView();
    public new virtual GridOptionsBehavior OptionsBehavior => (GridOptionsBehavior)base.OptionsBehavior;
    public new virtual GridOptionsSelection OptionsSelection => (GridOptionsSelection)base.OptionsSelection;
    public new virtual GridOptionsFilter OptionsFilter => (GridOptionsFilter)base.OptionsFilter;
    public virtual GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
    public virtual GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();

    public virtual int ColumnPanelRowHeight { get => columnPanelRowHeight; set { columnPanelRowHeight = value; LayoutChanged(); } }
    public virtual int FooterPanelHeight { get => footerHeight; set { footerHeight = value; LayoutChanged(); } }
    public virtual int RowHeight { get => rowHeight; set { rowHeight = value; LayoutChanged(); } }
    public virtual DrawFocusRectStyle FocusRectStyle { get; set; } = DrawFocusRectStyle.CellFocus;
    public virtual ScrollVisibility HorzScrollVisibility { get; set; } = ScrollVisibility.Auto;
    public virtual int LevelIndent { get; set; } = 12;
    public virtual string FilterPanelText => string.Join(" And ", Columns.Cast<GridColumn>().Where(c => c.FilterInfo?.Values != null).Select(c => c.FilterInfo.FilterString));

    public virtual int TopRowIndex
    {
      get => topRow;
      set { int v = Math.Max(0, Math.Min(value, Math.Max(0, RowCount - 1))); if (v == topRow) return; topRow = v; Invalidate(); }
    }
    public virtual int LeftCoord
    {
      get => leftCoord;
      set { int v = Math.Max(0, value); if (v == leftCoord) return; leftCoord = v; DoLeftCoordChanged(); }
    }
    protected virtual void DoLeftCoordChanged() => Invalidate();
    internal void ScrollRows(int delta) => TopRowIndex = Math.Max(0, Math.Min(TopRowIndex + delta, RowCount - ViewInfo.VisibleRowCount));

    protected virtual ScrollInfo CreateScrollInfo() => new ScrollInfo(this);
    protected internal virtual ScrollInfo ScrollInfo => scrollInfo ?? (scrollInfo = CreateScrollInfo());
    protected internal virtual GridViewInfo ViewInfo => GetViewInfo();
    public new virtual GridViewInfo GetViewInfo() => (GridViewInfo)base.GetViewInfo();
    internal override void OnGridChanged() { scrollInfo?.Detach(); scrollInfo = null; }

    /// <summary>Lays the view out again at once, so its view info is current before the next paint.</summary>
    public override void LayoutChanged()
    {
      base.LayoutChanged();
      if (!IsLocked && !IsDetailView && GridControl != null && GridControl.MainView == this) ViewInfo.Calc(GridControl.ClientRectangle);
    }

    internal override void Draw(Graphics g, Rectangle bounds)
    {
      var vi = ViewInfo;
      vi.Calc(bounds);
      vi.Painter.Draw(vi, new GraphicsCache(g));
    }

    internal override Rectangle CellBounds(int rowHandle, GridColumn column)
    {
      var vi = ViewInfo;
      var row = vi.RowsInfo.Cast<GridRowInfo>().FirstOrDefault(r => r.RowHandle == rowHandle);
      var col = vi.ColumnsInfo[column];
      return row == null || col == null ? Rectangle.Empty : new Rectangle(col.Bounds.X, row.Bounds.Y, col.Bounds.Width, row.Bounds.Height);
    }

    internal override void ColumnWidthChanged(GridColumn c) { OnColumnWidthChanged(c); base.ColumnWidthChanged(c); }
    protected virtual void OnColumnWidthChanged(GridColumn column) { }
    internal override void OnFocusedRowChanged(int old)
    {
      var vi = ViewInfo; int rows = Math.Max(1, vi.VisibleRowCount);
      int f = FocusedRowHandle;
      if (f >= 0 && f < TopRowIndex) TopRowIndex = f; else if (f >= TopRowIndex + rows) TopRowIndex = f - rows + 1;
    }
    internal override void RaiseCellValueChanged(CellValueChangedEventArgs e) => RaiseCellValueChangedEvent(e);

    /// <summary>Widens every visible column to fit its caption and texts.</summary>
    public virtual void BestFitColumns() { BeginUpdate(); foreach (var c in OrderedVisibleColumns.ToList()) BestFitColumn(c); EndUpdate(); }
    public virtual GridHitInfo CalcHitInfo(Point pt) => ViewInfo.CalcHitInfo(pt);
    public virtual void MakeColumnVisible(GridColumn column)
    {
      var ci = ViewInfo.ColumnsInfo[column]; var rows = ViewInfo.ViewRects.Rows;
      if (ci == null || OptionsView.ColumnAutoWidth) return;
      if (ci.Bounds.Left < rows.Left + ViewInfo.ViewRects.IndicatorWidth) LeftCoord -= rows.Left + ViewInfo.ViewRects.IndicatorWidth - ci.Bounds.Left;
      else if (ci.Bounds.Right > rows.Right) LeftCoord += ci.Bounds.Right - rows.Right;
    }
    public virtual void RefreshRows(bool updateOnly, bool sortRows) { if (sortRows) RefreshData(); else Invalidate(); }

    // ---- appearance and Raise* pipeline ----
    internal AppearanceObject CellAppearance(int rowHandle, GridColumn column, out GridRowCellState state)
    {
      bool focusedRow = rowHandle == FocusedRowHandle, gridFocused = GridControl != null && GridControl.ContainsFocus;
      state = (rowHandle % 2 == 0 ? GridRowCellState.Even : GridRowCellState.Odd) | (gridFocused ? GridRowCellState.GridFocused : 0);
      if (focusedRow) state |= GridRowCellState.Focused | GridRowCellState.Selected;
      if (focusedRow && column == FocusedColumn) state |= GridRowCellState.FocusedCell;
      var chain = new List<AppearanceObject>();
      bool showFocus = gridFocused || !OptionsSelection.EnableAppearanceHideSelection;
      if (focusedRow && column == FocusedColumn && OptionsSelection.EnableAppearanceFocusedCell && showFocus) chain.Add(Appearance.FocusedCell);
      if (focusedRow && OptionsSelection.EnableAppearanceFocusedRow && showFocus) chain.Add(Appearance.FocusedRow);
      chain.Add(column.AppearanceCell);
      if (rowHandle % 2 == 0 && OptionsView.EnableAppearanceEvenRow) chain.Add(Appearance.EvenRow);
      if (rowHandle % 2 == 1 && OptionsView.EnableAppearanceOddRow) chain.Add(Appearance.OddRow);
      chain.Add(Appearance.Row);
      var a = AppearanceObject.Combine(chain.ToArray());
      if (a.BackColor.IsEmpty) a.BackColor = focusedRow && OptionsSelection.EnableAppearanceFocusedRow && showFocus ? SystemColors.Highlight : GridControl?.BackColor ?? SystemColors.Window;
      if (a.ForeColor.IsEmpty) a.ForeColor = focusedRow && OptionsSelection.EnableAppearanceFocusedRow && showFocus ? SystemColors.HighlightText : GridControl?.ForeColor ?? SystemColors.WindowText;
      a.Font = a.FontOr(GridControl?.Font ?? Control.DefaultFont);
      return a;
    }

    internal AppearanceObject StyleCell(int rowHandle, GridColumn column, GridRowCellState state, AppearanceObject a) => RaiseGetRowCellStyle(rowHandle, column, state, a);
    protected virtual AppearanceObject RaiseGetRowCellStyle(int rowHandle, GridColumn column, GridRowCellState state, AppearanceObject appearance)
    {
      (Events[rowCellStyle] as RowCellStyleEventHandler)?.Invoke(this, new RowCellStyleEventArgs(rowHandle, column, appearance));
      return appearance;
    }
    internal void DrawCell(RowCellCustomDrawEventArgs e) => RaiseCustomDrawCell(e);
    protected virtual void RaiseCustomDrawCell(RowCellCustomDrawEventArgs e) => (Events[customDrawCell] as RowCellCustomDrawEventHandler)?.Invoke(this, e);
    internal void DrawRowIndicator(RowIndicatorCustomDrawEventArgs e) => (Events[customDrawRowIndicator] as RowIndicatorCustomDrawEventHandler)?.Invoke(this, e);
    internal void DrawFooter(RowObjectCustomDrawEventArgs e) => RaiseCustomDrawFooter(e);
    protected virtual void RaiseCustomDrawFooter(RowObjectCustomDrawEventArgs e) { }
    internal void DrawFooterCell(FooterCellCustomDrawEventArgs e) => RaiseCustomDrawFooterCell(e);
    protected virtual void RaiseCustomDrawFooterCell(FooterCellCustomDrawEventArgs e) { }
    internal void DrawFilterPanel(CustomDrawObjectEventArgs e) => RaiseCustomDrawFilterPanel(e);
    protected virtual void RaiseCustomDrawFilterPanel(CustomDrawObjectEventArgs e) { }
    protected virtual void RaiseDragObjectDrop(DragObjectDropEventArgs e) { }
    internal void ShowMenu(GridMenuEventArgs e) => RaiseShowGridMenu(e);
    protected virtual void RaiseShowGridMenu(GridMenuEventArgs e)
    {
      (Events[showGridMenu] as GridMenuEventHandler)?.Invoke(this, e);
      if (e.Allow && e.Menu != null && e.Menu.Items.Count > 0 && GridControl != null) e.Menu.ShowAsStrip(GridControl, e.Point);
    }
    internal virtual void DrawBandHeader(EventArgs e) { }

    /// <summary>Summary of a column over the shown rows, formatted by its summary display format.</summary>
    internal string SummaryText(GridColumn c)
    {
      var item = c.SummaryItem;
      if (item.SummaryType == SummaryItemType.None) return null;
      var field = string.IsNullOrEmpty(item.FieldName) ? c.FieldName : item.FieldName;
      var values = Enumerable.Range(0, RowCount).Select(i => Norm(GetRowCellValue(i, field))).Where(v => v != null).ToList();
      object result;
      switch (item.SummaryType)
      {
        case SummaryItemType.Count: result = values.Count; break;
        case SummaryItemType.Sum: result = values.Sum(v => Convert.ToDecimal(v)); break;
        default: return "";
      }
      var f = string.IsNullOrEmpty(item.DisplayFormat) ? "{0}" : item.DisplayFormat.Contains("{0") ? item.DisplayFormat : "{0:" + item.DisplayFormat + "}";
      return string.Format(f, result);
    }

    // ---- master/detail ----
    public virtual int GetRelationCount(int rowHandle)
    {
      var e = new MasterRowGetRelationCountEventArgs(rowHandle);
      (Events[relationCount] as MasterRowGetRelationCountEventHandler)?.Invoke(this, e);
      return e.RelationCount;
    }
    public virtual bool IsMasterRowEmpty(int rowHandle) => IsMasterRowEmptyEx(rowHandle, 0);
    public virtual bool IsMasterRowEmptyEx(int rowHandle, int relationIndex)
    {
      var e = new MasterRowEmptyEventArgs(rowHandle) { IsEmpty = GetRelationCount(rowHandle) <= relationIndex };
      (Events[masterEmpty] as MasterRowEmptyEventHandler)?.Invoke(this, e);
      return e.IsEmpty;
    }
    public virtual bool GetMasterRowExpanded(int rowHandle) => expanded.Contains(rowHandle);
    public virtual void SetMasterRowExpanded(int rowHandle, bool expand)
    {
      if (!IsValidRow(rowHandle) || expand == expanded.Contains(rowHandle)) return;
      if (!expand) { expanded.Remove(rowHandle); Details.Remove(rowHandle); LayoutChanged(); return; }
      if (IsMasterRowEmpty(rowHandle)) return;
      var childList = new MasterRowGetChildListEventArgs(rowHandle);
      (Events[childListKey] as MasterRowGetChildListEventHandler)?.Invoke(this, childList);
      var level = new MasterRowGetLevelDefaultViewEventArgs(rowHandle);
      (Events[levelView] as MasterRowGetLevelDefaultViewEventHandler)?.Invoke(this, level);
      var pattern = level.DefaultView;
      var detail = pattern != null && GridControl != null ? GridControl.CreateView(((ColumnView)pattern).ViewNameCore) ?? new GridView() : new GridView();
      if (pattern != null) { detail.Assign(pattern, true); if (detail is ColumnView dc && pattern is ColumnView pc) foreach (GridColumn c in pc.Columns) dc.Columns.Add(new GridColumn { FieldName = c.FieldName, Caption = c.Caption, Width = c.Width, VisibleIndex = c.VisibleIndex, Tag = c.Tag }); }
      detail.GridControl = GridControl;
      detail.parentView = this;
      ((ColumnView)detail).detailSource = childList.ChildList;
      ((ColumnView)detail).RefreshData();
      expanded.Add(rowHandle); Details[rowHandle] = detail;
      RaiseMasterRowExpanded(rowHandle, 0);
      LayoutChanged();
    }
    public virtual void ExpandMasterRow(int rowHandle) => SetMasterRowExpanded(rowHandle, true);
    public virtual void CollapseMasterRow(int rowHandle) => SetMasterRowExpanded(rowHandle, false);
    public virtual BaseView GetDetailView(int rowHandle, int relationIndex) => Details.TryGetValue(rowHandle, out var v) ? v : null;
    protected virtual void RaiseMasterRowExpanded(int rowHandle, int relationIndex) { }
    internal override void OnDataChanged(int oldFocused) { expanded.Clear(); Details.Clear(); }
    internal BaseView ViewAt(Point p)
    {
      foreach (var d in Details.Values) if (d.fViewInfo != null && d.fViewInfo.Bounds.Contains(p)) return (d as GridView)?.ViewAt(p) ?? d;
      return this;
    }

    // ---- filter popup ----
    internal override void OnFilterPopup(CheckedColumnFilterPopup popup) =>
      (Events[filterPopupKey] as FilterPopupCheckedListBoxEventHandler)?.Invoke(this, new FilterPopupCheckedListBoxEventArgs(popup.Item as RepositoryItemCheckedComboBoxEdit));

    // ---- events ----
    static readonly object rowCellStyle = new object(), customDrawCell = new object(), customDrawRowIndicator = new object(),
      showGridMenu = new object(), masterEmpty = new object(), childListKey = new object(), levelView = new object(),
      relationCount = new object(), relationName = new object(), filterPopupKey = new object();
    public event RowCellStyleEventHandler RowCellStyle { add => Events.AddHandler(rowCellStyle, value); remove => Events.RemoveHandler(rowCellStyle, value); }
    public event RowCellCustomDrawEventHandler CustomDrawCell { add => Events.AddHandler(customDrawCell, value); remove => Events.RemoveHandler(customDrawCell, value); }
    public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator { add => Events.AddHandler(customDrawRowIndicator, value); remove => Events.RemoveHandler(customDrawRowIndicator, value); }
    public event GridMenuEventHandler ShowGridMenu { add => Events.AddHandler(showGridMenu, value); remove => Events.RemoveHandler(showGridMenu, value); }
    public event MasterRowEmptyEventHandler MasterRowEmpty { add => Events.AddHandler(masterEmpty, value); remove => Events.RemoveHandler(masterEmpty, value); }
    public event MasterRowGetChildListEventHandler MasterRowGetChildList { add => Events.AddHandler(childListKey, value); remove => Events.RemoveHandler(childListKey, value); }
    public event MasterRowGetLevelDefaultViewEventHandler MasterRowGetLevelDefaultView { add => Events.AddHandler(levelView, value); remove => Events.RemoveHandler(levelView, value); }
    public event MasterRowGetRelationCountEventHandler MasterRowGetRelationCount { add => Events.AddHandler(relationCount, value); remove => Events.RemoveHandler(relationCount, value); }
    public event MasterRowGetRelationNameEventHandler MasterRowGetRelationName { add => Events.AddHandler(relationName, value); remove => Events.RemoveHandler(relationName, value); }
    public event FilterPopupCheckedListBoxEventHandler ShowFilterPopupCheckedListBox { add => Events.AddHandler(filterPopupKey, value); remove => Events.RemoveHandler(filterPopupKey, value); }
  }

  public class GridMenuEventArgs : EventArgs
  {
    internal GridMenuEventArgs(GridViewMenu menu, GridHitInfo hitInfo, Point point) { Menu = menu; HitInfo = hitInfo; Point = point; }
    public bool Allow { get; set; } = true;
    public GridHitInfo HitInfo { get; }
    public GridViewMenu Menu { get; set; }
    public Point Point { get; }
  }
  public delegate void GridMenuEventHandler(object sender, GridMenuEventArgs e);

  public class RowCellStyleEventArgs : EventArgs
  {
    internal RowCellStyleEventArgs(int rowHandle, GridColumn column, AppearanceObject appearance) { RowHandle = rowHandle; Column = column; Appearance = appearance; }
    public AppearanceObject Appearance { get; }
    public GridColumn Column { get; }
    public int RowHandle { get; }
  }
  public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

  public class RowIndicatorCustomDrawEventArgs : RowObjectCustomDrawEventArgs
  {
    internal RowIndicatorCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, ObjectPainter painter, IndicatorObjectInfoArgs info)
      : base(cache, bounds, appearance, painter, info, info.RowHandle) { }
    public new IndicatorObjectInfoArgs Info => (IndicatorObjectInfoArgs)base.Info;
  }
  public delegate void RowIndicatorCustomDrawEventHandler(object sender, RowIndicatorCustomDrawEventArgs e);

  public class FooterCellCustomDrawEventArgs : CustomDrawObjectEventArgs
  {
    internal FooterCellCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance)
      : base(cache, bounds, appearance, null, null) { }
  }

  public class MasterRowEmptyEventArgs : EventArgs
  {
    internal MasterRowEmptyEventArgs(int rowHandle) { RowHandle = rowHandle; }
    public bool IsEmpty { get; set; }
    public int RowHandle { get; }
  }
  public delegate void MasterRowEmptyEventHandler(object sender, MasterRowEmptyEventArgs e);

  public class MasterRowGetChildListEventArgs : EventArgs
  {
    internal MasterRowGetChildListEventArgs(int rowHandle) { RowHandle = rowHandle; }
    public IList ChildList { get; set; }
    public int RowHandle { get; }
  }
  public delegate void MasterRowGetChildListEventHandler(object sender, MasterRowGetChildListEventArgs e);

  public class MasterRowGetLevelDefaultViewEventArgs : EventArgs
  {
    internal MasterRowGetLevelDefaultViewEventArgs(int rowHandle) { RowHandle = rowHandle; }
    public BaseView DefaultView { get; set; }
    internal int RowHandle { get; }
  }
  public delegate void MasterRowGetLevelDefaultViewEventHandler(object sender, MasterRowGetLevelDefaultViewEventArgs e);

  public class MasterRowGetRelationCountEventArgs : EventArgs
  {
    internal MasterRowGetRelationCountEventArgs(int rowHandle) { RowHandle = rowHandle; }
    public int RelationCount { get; set; }
    public int RowHandle { get; }
  }
  public delegate void MasterRowGetRelationCountEventHandler(object sender, MasterRowGetRelationCountEventArgs e);

  public class MasterRowGetRelationNameEventArgs : EventArgs
  {
    internal MasterRowGetRelationNameEventArgs(int rowHandle) { RowHandle = rowHandle; }
    public string RelationName { get; set; }
    public int RowHandle { get; }
  }
  public delegate void MasterRowGetRelationNameEventHandler(object sender, MasterRowGetRelationNameEventArgs e);

  public class FilterPopupCheckedListBoxEventArgs : EventArgs
  {
    internal FilterPopupCheckedListBoxEventArgs(RepositoryItemCheckedComboBoxEdit item) { CheckedComboBox = item; }
    public RepositoryItemCheckedComboBoxEdit CheckedComboBox { get; }
  }
  public delegate void FilterPopupCheckedListBoxEventHandler(object sender, FilterPopupCheckedListBoxEventArgs e);

  public class DragObjectDropEventArgs : EventArgs { }
}
