// Stand-in for the DevExpress WinForms suite (grid control, columns, views): only the members the
// project's files use, written from their callers. The grid lays out, paints and handles its own rows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Controls;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Registrator;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Base.Handler;
using DevExpress.XtraGrid.Views.Base.ViewInfo;
using ListSource = DevExpress.XtraEditors.Repository.ListSource;

namespace DevExpress.XtraGrid
{
  /// <summary>
  /// Grid control: shows its MainView over DataSource. Views are made by the registrators that
  /// RegisterAvailableViewsCore adds, by name (CreateView, CreateDefaultView). Mouse input goes to the
  /// handler of the view under the pointer.
  /// </summary>
  public class GridControl : Control, ISupportInitialize, ISupportLookAndFeel
  {
    public const int InvalidRowHandle = int.MinValue;
    BaseView mainView; object dataSource; InfoCollection views; int updateCount;
    internal BaseView MouseView;

    public GridControl()
    {
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
      BackColor = SystemColors.Window;
    }

    public void BeginInit() { }
    public void EndInit() { ForceInitialize(); }
    public virtual void ForceInitialize() { (MainView as ColumnView)?.RefreshData(); }
    public virtual void BeginUpdate() => updateCount++;
    public virtual void EndUpdate() { if (--updateCount <= 0) { updateCount = 0; Invalidate(true); } }

    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public virtual ToolTipController ToolTipController { get; set; }
    public virtual ViewRepositoryCollection ViewCollection { get; } = new ViewRepositoryCollection();
    public virtual RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();

    public virtual BaseView MainView
    {
      get
      {
        if (mainView == null && !IsDisposed) MainView = CreateDefaultView();
        return mainView;
      }
      set
      {
        if (mainView == value) return;
        mainView = value;
        if (value != null) { ViewCollection.AddIfMissing(value); if (value.GridControl != this) value.GridControl = this; (value as ColumnView)?.RefreshData(); }
        Invalidate();
      }
    }

    public virtual object DataSource
    {
      get => dataSource;
      set { dataSource = value; (mainView as ColumnView)?.RefreshData(); Invalidate(); }
    }

    internal InfoCollection AvailableViews
    {
      get { if (views == null) { views = new InfoCollection(); RegisterAvailableViewsCore(views); } return views; }
    }
    protected virtual void RegisterAvailableViewsCore(InfoCollection collection)
    {
      collection.Add(new GridInfoRegistrator());
      collection.Add(new BandedGridInfoRegistrator());
    }
    protected virtual BaseView CreateDefaultView() => CreateView("GridView");
    public virtual BaseView CreateView(string viewName)
    {
      var view = AvailableViews[viewName]?.CreateView(this);
      if (view != null && view.GridControl != this) view.GridControl = this;
      return view;
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);
      if (updateCount > 0) return;
      var view = MainView;
      if (view == null) { e.Graphics.Clear(BackColor); return; }
      view.Draw(e.Graphics, ClientRectangle);
    }

    protected override void OnResize(EventArgs e) { mainView?.LayoutChanged(); base.OnResize(e); }

    BaseView ViewAt(Point p) => (MainView as Views.Grid.GridView)?.ViewAt(p) ?? MainView;
    DXMouseEventArgs Args(MouseEventArgs e) => new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta);

    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e);
      if (!Focused && !ContainsFocus) Focus();
      MouseView = ViewAt(e.Location);
      MouseView?.Handler.DoMouseDown(Args(e));
    }
    protected override void OnMouseUp(MouseEventArgs e)
    {
      base.OnMouseUp(e);
      var v = MouseView ?? ViewAt(e.Location);
      v?.Handler.DoMouseUp(Args(e));
    }
    protected override void OnMouseMove(MouseEventArgs e)
    {
      base.OnMouseMove(e);
      var v = e.Button != MouseButtons.None && MouseView != null ? MouseView : ViewAt(e.Location);
      v?.Handler.DoMouseMove(Args(e));
    }
    // A right click is the menu's (OnMouseUp): only a left click reaches the view's click.
    protected override void OnMouseClick(MouseEventArgs e) { base.OnMouseClick(e); if (e.Button == MouseButtons.Left) ViewAt(e.Location)?.Handler.DoClick(Args(e)); }
    protected override void OnMouseDoubleClick(MouseEventArgs e) { base.OnMouseDoubleClick(e); ViewAt(e.Location)?.Handler.DoDoubleClick(Args(e)); }
    protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); mainView?.Handler.DoMouseLeave(e); }
    protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); (ViewAt(e.Location) as Views.Grid.GridView)?.ScrollRows(-Math.Sign(e.Delta) * 3); }
  }

  public class ViewRepositoryCollection : CollectionBase
  {
    public BaseView this[int index] => (BaseView)List[index];
    public void AddRange(BaseView[] views) { foreach (var v in views) AddIfMissing(v); }
    internal void AddIfMissing(BaseView v) { if (!List.Contains(v)) List.Add(v); }
  }

  public class RepositoryItemCollection : CollectionBase
  {
    public void AddRange(RepositoryItem[] items) { foreach (var i in items) List.Add(i); }
  }
}

namespace DevExpress.XtraGrid.Columns
{
  public enum FixedStyle { None, Left, Right }

  public class OptionsColumn : BaseOptions { public virtual bool AllowSort { get; set; } = true; }

  /// <summary>A column filter: the rows whose value is one of Values.</summary>
  public class ColumnFilterInfo
  {
    public ColumnFilterInfo() { }
    internal ColumnFilterInfo(GridColumn column, object[] values) { Values = values; FilterString = values == null ? "" : $"[{column.FieldName}] In ({string.Join(", ", values.Select(v => v == null || v is DBNull ? "null" : "'" + v + "'"))})"; }
    public virtual string FilterString { get; } = "";
    internal object[] Values;
  }

  public class GridSummaryItem
  {
    public virtual SummaryItemType SummaryType { get; set; } = SummaryItemType.None;
    public virtual string DisplayFormat { get; set; } = "";
    public virtual string FieldName { get; set; } = "";
  }

  public class GridColumnSummaryItem : GridSummaryItem { }

  /// <summary>One column of a view: data field, caption, place, width, sort order, format, editor and appearances.</summary>
  public class GridColumn : Component
  {
    string caption = "", fieldName = ""; bool visible; int visibleIndex = -1, width = 75, minWidth = 20; ColumnSortOrder sortOrder;
    internal ColumnView View;

    public GridColumn()
    {
      AppearanceCell.Changed += (s, e) => View?.Invalidate();
      AppearanceHeader.Changed += (s, e) => View?.Invalidate();
    }

    public virtual AppearanceObjectEx AppearanceCell { get; } = new AppearanceObjectEx();
    public virtual AppearanceObjectEx AppearanceHeader { get; } = new AppearanceObjectEx();
    public virtual string Caption { get => caption; set { caption = value ?? ""; View?.Invalidate(); } }
    internal string ViewCaption => string.IsNullOrEmpty(caption) ? fieldName : caption;
    public virtual RepositoryItem ColumnEdit { get; set; }
    public virtual FormatInfo DisplayFormat { get; } = new FormatInfo();
    public virtual string FieldName { get => fieldName; set { fieldName = value ?? ""; View?.LayoutChanged(); } }
    public virtual ColumnFilterInfo FilterInfo { get; set; } = new ColumnFilterInfo();
    public virtual int MinWidth { get => minWidth; set { minWidth = value; View?.LayoutChanged(); } }
    public virtual string Name { get; set; }
    public virtual OptionsColumn OptionsColumn { get; } = new OptionsColumn();
    public virtual object Tag { get; set; }
    public virtual GridColumnSummaryItem SummaryItem { get; } = new GridColumnSummaryItem();

    /// <summary>The editor the cells use: ColumnEdit, else a check box for bool, a date edit for dates, a text edit otherwise.</summary>
    public virtual RepositoryItem RealColumnEdit
    {
      get
      {
        if (ColumnEdit != null) return ColumnEdit;
        var t = View?.FieldType(this);
        if (t == typeof(bool)) return new RepositoryItemCheckEdit();
        if (t == typeof(DateTime)) return new RepositoryItemDateEdit();
        return new RepositoryItemTextEdit();
      }
    }

    public virtual bool Visible
    {
      get => visible;
      set
      {
        if (visible == value) return;
        if (View == null) { visible = value; visibleIndex = value ? int.MaxValue : -1; return; }
        View.SetVisibleIndex(this, value ? int.MaxValue : -1); View.LayoutChanged();
      }
    }
    public virtual int VisibleIndex
    {
      get => visibleIndex;
      set { if (View != null) View.SetVisibleIndex(this, value); else { visibleIndex = value; visible = value >= 0; } View?.LayoutChanged(); }
    }
    internal void SetVisibleIndexCore(int i) { visibleIndex = i; visible = i >= 0; }

    public virtual int Width
    {
      get => width;
      set { int w = Math.Max(minWidth, value); if (w == width) return; width = w; View?.ColumnWidthChanged(this); }
    }
    internal void SetWidthCore(int w) => width = Math.Max(minWidth, w);

    public virtual ColumnSortOrder SortOrder
    {
      get => sortOrder;
      set { if (sortOrder == value) return; sortOrder = value; View?.ColumnSortChanged(this); }
    }

    /// <summary>The column's place among the sorted columns; -1 when it is not sorted.</summary>
    public virtual int SortIndex => View == null ? -1 : View.SortInfo.Columns.ToList().IndexOf(this);

    /// <summary>Widens or narrows the column to fit its caption and the display texts of the rows.</summary>
    public virtual void BestFit() => View?.BestFitColumn(this);
  }

  public class GridColumnCollection : CollectionBase, IEnumerable
  {
    internal ColumnView View;
    internal GridColumnCollection(ColumnView view) { View = view; }
    public GridColumn this[int index] => (GridColumn)List[index];
    public GridColumn this[string fieldName] => ColumnByFieldName(fieldName);
    public GridColumn ColumnByFieldName(string fieldName) { foreach (GridColumn c in List) if (c.FieldName == fieldName) return c; return null; }
    public void Add(GridColumn column) => List.Add(column);
    public void AddRange(GridColumn[] columns) { foreach (var c in columns) List.Add(c); }
    protected override void OnInsertComplete(int index, object value)
    {
      var c = (GridColumn)value;
      c.View = View;
      if (c.Visible) View.SetVisibleIndex(c, c.VisibleIndex);
      View.LayoutChanged();
    }
    protected override void OnRemoveComplete(int index, object value) { ((GridColumn)value).View = null; View.LayoutChanged(); }
    protected override void OnClearComplete() => View.LayoutChanged();
  }

  public class GridColumnReadOnlyCollection : CollectionBase
  {
    internal GridColumnReadOnlyCollection(IEnumerable<GridColumn> columns) { foreach (var c in columns) InnerList.Add(c); }
    public GridColumn this[int index] => (GridColumn)InnerList[index];
  }

  public class GridColumnSortInfo
  {
    internal GridColumnSortInfo() { }
  }

  /// <summary>The sorted columns of a view, in sort priority.</summary>
  public class GridColumnSortInfoCollection : CollectionBase
  {
    internal GridColumnSortInfoCollection() { }
    public GridColumnSortInfo Add(GridColumn column, ColumnSortOrder sortOrder)
    {
      column.SortOrder = ColumnSortOrder.None;
      column.SortOrder = sortOrder;
      return new GridColumnSortInfo();
    }
    internal IEnumerable<GridColumn> Columns => InnerList.Cast<GridColumn>();
    internal void Set(GridColumn c) { InnerList.Remove(c); if (c.SortOrder != ColumnSortOrder.None) InnerList.Add(c); }
  }
}

namespace DevExpress.XtraGrid.Views.Base
{
  [Flags] public enum GridRowCellState { Default = 0, Focused = 1, Selected = 2, FocusedCell = 4, GridFocused = 8, Even = 32, Odd = 64, Hot = 128 }
  public enum ShowButtonModeEnum { Default, ShowAlways, ShowForFocusedRow, ShowForFocusedCell, ShowOnlyInEditor }
  public enum ScrollVisibility { Never, Always, Auto }

  /// <summary>
  /// A view of a grid control. Its view info (field fViewInfo) and handler come from the registrator of its
  /// ViewName in the grid's available views.
  /// </summary>
  public class BaseView : Component, ISupportLookAndFeel, ISupportInitialize
  {
    GridControl grid; BaseInfoRegistrator registrator; int updateCount;
    internal BaseViewInfo fViewInfo;
    internal BaseViewHandler fHandler;
    internal BaseView parentView;

    public void BeginInit() => BeginUpdate();
    public void EndInit() => EndUpdate();

    public virtual bool IsVisible => grid != null && grid.Visible && (grid.MainView == this || parentView != null);
    public virtual GridControl GridControl
    {
      get => grid;
      set
      {
        if (grid == value) return;
        grid = value; registrator = null; fHandler = null;
        value?.ViewCollection.AddIfMissing(this);
        fViewInfo = value == null ? null : Registrator.CreateViewInfo(this);
        OnGridChanged();
      }
    }
    internal virtual void OnGridChanged() { }
    public virtual string Name { get; set; }
    public virtual BaseView ParentView => parentView;
    public virtual bool IsDetailView => parentView != null;
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public virtual BorderStyles BorderStyle { get; set; }

    public virtual void BeginUpdate() => updateCount++;
    public virtual void EndUpdate() { if (--updateCount <= 0) { updateCount = 0; LayoutChanged(); } }
    internal bool IsLocked => updateCount > 0;
    public virtual void BeginDataUpdate() => BeginUpdate();
    public virtual void EndDataUpdate() { EndUpdate(); RefreshDataCore(); }
    internal virtual void RefreshDataCore() { }
    public virtual void Invalidate() { if (!IsLocked) grid?.Invalidate(); }
    public virtual void LayoutChanged() => Invalidate();

    /// <summary>Copies the other view's name and, on request, its event handlers.</summary>
    public virtual void Assign(BaseView v, bool copyEvents)
    {
      if (v == null) return;
      Name = v.Name;
      if (copyEvents) Events.AddHandlers(v.Events);
    }

    protected virtual string ViewName => "BaseView";
    internal string ViewNameCore => ViewName;
    internal virtual BaseInfoRegistrator DefaultRegistrator => new GridInfoRegistrator();
    internal BaseInfoRegistrator Registrator => registrator ?? (registrator = (grid?.AvailableViews[ViewName] is BaseInfoRegistrator r && r.Fits(this) ? r : DefaultRegistrator));
    public virtual BaseViewInfo GetViewInfo() => fViewInfo ?? (fViewInfo = Registrator.CreateViewInfo(this));
    internal BaseViewHandler Handler => fHandler ?? (fHandler = Registrator.CreateHandler(this));
    internal virtual void Draw(Graphics g, Rectangle bounds) { }

    public virtual object DataSource => null;
    public virtual int RowCount => 0;
    public virtual int DataRowCount => RowCount;

    static readonly object mouseDown = new object(), mouseUp = new object(), mouseMove = new object(), click = new object(), doubleClick = new object();
    public event MouseEventHandler MouseDown { add => Events.AddHandler(mouseDown, value); remove => Events.RemoveHandler(mouseDown, value); }
    public event MouseEventHandler MouseUp { add => Events.AddHandler(mouseUp, value); remove => Events.RemoveHandler(mouseUp, value); }
    public event MouseEventHandler MouseMove { add => Events.AddHandler(mouseMove, value); remove => Events.RemoveHandler(mouseMove, value); }
    public event EventHandler Click { add => Events.AddHandler(click, value); remove => Events.RemoveHandler(click, value); }
    public event EventHandler DoubleClick { add => Events.AddHandler(doubleClick, value); remove => Events.RemoveHandler(doubleClick, value); }
    internal void RaiseMouse(string kind, MouseEventArgs e)
    {
      var key = kind == "down" ? mouseDown : kind == "up" ? mouseUp : mouseMove;
      (Events[key] as MouseEventHandler)?.Invoke(this, e);
    }
    internal void RaiseClick(EventArgs e, bool isDouble) => (Events[isDouble ? doubleClick : click] as EventHandler)?.Invoke(this, e);
  }

  public class ColumnViewOptionsView : BaseOptions { public virtual bool ShowFooter { get; set; } }
  public class ColumnViewOptionsBehavior : BaseOptions
  {
    public virtual bool Editable { get; set; } = true;
    public virtual EditorShowMode EditorShowMode { get; set; }
  }
  public class ColumnViewOptionsSelection : BaseOptions
  {
    public virtual bool EnableAppearanceFocusedCell { get; set; } = true;
    public virtual bool EnableAppearanceFocusedRow { get; set; } = true;
    public virtual bool EnableAppearanceHideSelection { get; set; } = true;
  }
  public class ColumnViewOptionsFilter : BaseOptions { public virtual bool AllowFilterEditor { get; set; } = true; }

  /// <summary>
  /// A view with columns over a data source (DataTable/DataView, lists): row handles are the positions of the
  /// filtered and sorted rows. Display text comes from the column format, then RaiseCustomColumnDisplayText.
  /// </summary>
  public class ColumnView : BaseView
  {
    IList list = new object[0]; int[] handles = new int[0];
    ColumnViewOptionsView optionsView; int focusedRow = GridControl.InvalidRowHandle; GridColumn focusedColumn;
    int sortLock; bool dirty = true; IBindingList bound;
    readonly List<GridColumn> visibleOrder = new List<GridColumn>();

    public ColumnView()
    {
      Columns = CreateColumns();
      SortInfo = new GridColumnSortInfoCollection();
    }
    internal virtual GridColumnCollection CreateColumns() => new GridColumnCollection(this);

    public virtual GridColumnCollection Columns { get; }
    public virtual GridColumnSortInfoCollection SortInfo { get; }
    public virtual GridColumnReadOnlyCollection VisibleColumns => new GridColumnReadOnlyCollection(OrderedVisibleColumns);
    internal virtual IEnumerable<GridColumn> OrderedVisibleColumns => visibleOrder;
    public virtual ColumnViewOptionsView OptionsView => optionsView ?? (optionsView = CreateOptionsView());
    protected virtual ColumnViewOptionsView CreateOptionsView() => new ColumnViewOptionsView();
    public virtual ShowButtonModeEnum ShowButtonMode { get; set; }

    internal void SetVisibleIndex(GridColumn c, int index)
    {
      visibleOrder.Remove(c);
      if (index >= 0) visibleOrder.Insert(Math.Min(index, visibleOrder.Count), c);
      c.SetVisibleIndexCore(-1);
      for (int i = 0; i < visibleOrder.Count; i++) visibleOrder[i].SetVisibleIndexCore(i);
    }

    internal virtual void ColumnWidthChanged(GridColumn c) => LayoutChanged();
    internal void ColumnSortChanged(GridColumn c) { SortInfo.Set(c); if (sortLock == 0) RefreshData(); }
    public virtual void BeginSort() => sortLock++;
    public virtual void EndSort() { if (--sortLock <= 0) { sortLock = 0; RefreshData(); } }
    public virtual void ClearSorting()
    {
      BeginSort();
      foreach (var c in SortInfo.Columns.ToList()) c.SortOrder = ColumnSortOrder.None;
      EndSort();
    }

    // ---- data ----
    public override object DataSource => GridControl?.DataSource;
    internal virtual object ViewDataSource => parentView != null ? detailSource : GridControl?.DataSource;
    internal object detailSource;

    public virtual void RefreshData() { dirty = true; RefreshDataCore(); }
    internal override void RefreshDataCore()
    {
      if (IsLocked) return;
      dirty = false;
      var newList = ListSource.GetList(ViewDataSource);
      if (!ReferenceEquals(newList, list))
      {
        if (bound != null) bound.ListChanged -= OnListChanged;
        list = newList;
        bound = list as IBindingList;
        if (bound != null) bound.ListChanged += OnListChanged;
      }
      if (Columns.Count == 0 && list.Count >= 0) PopulateColumns();
      var rows = Enumerable.Range(0, list.Count);
      foreach (GridColumn c in Columns)
        if (c.FilterInfo?.Values != null) { var col = c; rows = rows.Where(i => col.FilterInfo.Values.Contains(Norm(GetListValue(i, col)))); }
      var sorted = SortInfo.Columns.ToList();
      var arr = rows.ToArray();
      if (sorted.Count > 0)
      {
        var keys = arr.Select(i => sorted.Select(c => GetListValue(i, c)).ToArray()).ToArray();
        var order = Enumerable.Range(0, arr.Length).ToArray();
        Array.Sort(order, (a, b) =>
        {
          for (int k = 0; k < sorted.Count; k++)
          {
            int r = CompareValues(keys[a][k], keys[b][k]);
            if (r != 0) return sorted[k].SortOrder == ColumnSortOrder.Descending ? -r : r;
          }
          return a.CompareTo(b);
        });
        arr = order.Select(o => arr[o]).ToArray();
      }
      int oldFocused = focusedRow, focusedItem = focusedRow >= 0 && focusedRow < handles.Length ? handles[focusedRow] : -1;
      handles = arr;
      int kept = focusedItem < 0 ? -1 : Array.IndexOf(handles, focusedItem);
      if (kept >= 0) focusedRow = kept;
      else if (focusedRow >= handles.Length || (focusedRow < 0 && handles.Length > 0)) focusedRow = handles.Length > 0 ? Math.Min(Math.Max(0, focusedRow), handles.Length - 1) : GridControl.InvalidRowHandle;
      OnDataChanged(oldFocused);
      LayoutChanged();
    }
    internal virtual void OnDataChanged(int oldFocused) { }

    void OnListChanged(object sender, ListChangedEventArgs e) { if (!IsLocked) { RefreshData(); } else dirty = true; }
    public override void EndUpdate() { base.EndUpdate(); if (dirty && !IsLocked) RefreshDataCore(); }

    internal static object Norm(object v) => v is DBNull ? null : v;
    internal static int CompareValues(object x, object y)
    {
      x = Norm(x); y = Norm(y);
      if (x == null || y == null) return x == null ? (y == null ? 0 : -1) : 1;
      if (x.GetType() == y.GetType() && x is IComparable cx) return cx.CompareTo(y);
      if (x is IConvertible && y is IConvertible && !(x is string) && !(y is string))
        try { return Convert.ToDouble(x).CompareTo(Convert.ToDouble(y)); } catch (FormatException) { } catch (InvalidCastException) { }
      return string.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCulture);
    }

    void PopulateColumns()
    {
      var names = ListSource.FieldNames(list);
      foreach (var n in names) Columns.Add(new GridColumn { FieldName = n, Caption = n, Visible = true });
    }

    internal Type FieldType(GridColumn c)
    {
      if (list is DataView dv && dv.Table.Columns.Contains(c.FieldName)) return dv.Table.Columns[c.FieldName].DataType;
      var p = ListBindingHelper.GetListItemProperties(list).Find(c.FieldName, true);
      return p == null ? null : Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
    }

    object GetListValue(int listIndex, GridColumn c) => ListSource.GetValue(list[listIndex], c.FieldName);
    internal bool IsValidRow(int rowHandle) { if (dirty) RefreshDataCore(); return rowHandle >= 0 && rowHandle < handles.Length; }

    public override int RowCount { get { if (dirty) RefreshDataCore(); return handles.Length; } }
    public virtual object GetRow(int rowHandle) => IsValidRow(rowHandle) ? list[handles[rowHandle]] : null;
    public virtual DataRow GetDataRow(int rowHandle) { var r = GetRow(rowHandle); return r is DataRowView v ? v.Row : r as DataRow; }
    public virtual object GetRowCellValue(int rowHandle, GridColumn column) => column == null ? null : GetRowCellValue(rowHandle, column.FieldName);
    public virtual object GetRowCellValue(int rowHandle, string fieldName) => IsValidRow(rowHandle) ? ListSource.GetValue(list[handles[rowHandle]], fieldName) : null;
    public virtual object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);
    public virtual void SetRowCellValue(int rowHandle, GridColumn column, object value)
    {
      if (!IsValidRow(rowHandle) || column == null) return;
      ListSource.SetValue(list[handles[rowHandle]], column.FieldName, value);
      RaiseCellValueChanged(new CellValueChangedEventArgs(rowHandle, column, value));
      if (bound == null) RefreshData(); else Invalidate();
    }
    internal virtual void RaiseCellValueChanged(CellValueChangedEventArgs e) { }

    /// <summary>Adds a row to the data source (a list that can add rows) and focuses it.</summary>
    public virtual void AddNewRow()
    {
      if (dirty) RefreshDataCore();
      if (!(list is IBindingList b) || !b.AllowNew) return;
      var row = b.AddNew();
      (row as IEditableObject)?.EndEdit();
      RefreshData();
      FocusedRowHandle = GetRowHandle(list.IndexOf(row) >= 0 ? list.IndexOf(row) : list.Count - 1);
    }
    public virtual void RefreshRow(int rowHandle) => Invalidate();
    public virtual int GetVisibleIndex(int rowHandle) => IsValidRow(rowHandle) ? rowHandle : -1;
    public virtual int GetVisibleRowHandle(int rowVisibleIndex) => IsValidRow(rowVisibleIndex) ? rowVisibleIndex : GridControl.InvalidRowHandle;
    public virtual int GetNextVisibleRow(int rowVisibleIndex) => IsValidRow(rowVisibleIndex + 1) ? rowVisibleIndex + 1 : GridControl.InvalidRowHandle;
    public virtual int GetRowHandle(int dataSourceIndex) { if (dirty) RefreshDataCore(); int i = Array.IndexOf(handles, dataSourceIndex); return i < 0 ? GridControl.InvalidRowHandle : i; }
    internal object[] DistinctValues(GridColumn c) => Enumerable.Range(0, list.Count).Select(i => Norm(GetListValue(i, c))).Distinct().OrderBy(v => v, Comparer<object>.Create(CompareValues)).ToArray();

    /// <summary>Display text of a cell: the column's display format, then the CustomColumnDisplayText pipeline.</summary>
    internal string GetDisplayText(int rowHandle, GridColumn column, object value)
    {
      var ri = column.ColumnEdit;
      string text = ri != null && !(ri is RepositoryItemCheckEdit) && (column.DisplayFormat.FormatType == FormatType.None) ? ri.GetDisplayText(value) : column.DisplayFormat.GetDisplayText(value);
      var e = new CustomColumnDisplayTextEventArgs(column, rowHandle, value, text);
      RaiseCustomColumnDisplayText(e);
      return e.DisplayText;
    }
    public virtual string GetRowCellDisplayText(int rowHandle, string fieldName)
    {
      var c = Columns[fieldName];
      return c == null ? Convert.ToString(GetRowCellValue(rowHandle, fieldName)) : GetDisplayText(rowHandle, c, GetRowCellValue(rowHandle, c));
    }

    static readonly object customText = new object(), cellChanged = new object(), filterEditor = new object();
    public event FilterControlEventHandler FilterEditorCreated { add => Events.AddHandler(filterEditor, value); remove => Events.RemoveHandler(filterEditor, value); }
    public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText { add => Events.AddHandler(customText, value); remove => Events.RemoveHandler(customText, value); }
    public event CellValueChangedEventHandler CellValueChanged { add => Events.AddHandler(cellChanged, value); remove => Events.RemoveHandler(cellChanged, value); }
    protected virtual void RaiseCustomColumnDisplayText(CustomColumnDisplayTextEventArgs e) => (Events[customText] as CustomColumnDisplayTextEventHandler)?.Invoke(this, e);
    internal void RaiseCellValueChangedEvent(CellValueChangedEventArgs e) => (Events[cellChanged] as CellValueChangedEventHandler)?.Invoke(this, e);

    // ---- focus ----
    public virtual int FocusedRowHandle
    {
      get { if (dirty) RefreshDataCore(); return focusedRow; }
      set
      {
        if (!IsValidRow(value)) value = GridControl.InvalidRowHandle;
        if (value == focusedRow) return;
        CloseEditor();
        int old = focusedRow; focusedRow = value;
        OnFocusedRowChanged(old);
        Invalidate();
      }
    }
    internal virtual void OnFocusedRowChanged(int old) { }
    public virtual GridColumn FocusedColumn { get => focusedColumn; set { if (focusedColumn == value) return; CloseEditor(); focusedColumn = value; Invalidate(); } }

    // ---- editing ----
    public virtual ColumnViewOptionsBehavior OptionsBehavior => behavior ?? (behavior = new Views.Grid.GridOptionsBehavior());
    public virtual ColumnViewOptionsSelection OptionsSelection => selection ?? (selection = new Views.Grid.GridOptionsSelection());
    public virtual ColumnViewOptionsFilter OptionsFilter => filter ?? (filter = new Views.Grid.GridOptionsFilter());
    ColumnViewOptionsBehavior behavior; ColumnViewOptionsSelection selection; ColumnViewOptionsFilter filter;

    BaseEdit editor; int editRow; GridColumn editColumn;
    public virtual bool IsEditing => editor != null;
    public virtual BaseEdit ActiveEditor => editor;
    internal virtual Rectangle CellBounds(int rowHandle, GridColumn column) => Rectangle.Empty;

    /// <summary>Opens the column's editor over the focused cell; leaving it or Enter posts the value, Escape drops it.</summary>
    public virtual void ShowEditor()
    {
      if (editor != null || !OptionsBehavior.Editable || focusedColumn == null || !IsValidRow(focusedRow) || GridControl == null) return;
      var bounds = CellBounds(focusedRow, focusedColumn);
      if (bounds.IsEmpty) return;
      var ri = focusedColumn.RealColumnEdit;
      var e = ri.CreateEditor();
      e.Properties.AutoHeight = false;
      e.Bounds = bounds;
      e.EditValue = GetRowCellValue(focusedRow, focusedColumn);
      editor = e; editRow = focusedRow; editColumn = focusedColumn;
      e.KeyDown += (s, k) => { if (k.KeyCode == Keys.Enter) CloseEditor(); else if (k.KeyCode == Keys.Escape) HideEditor(); };
      e.Leave += (s, a) => { if (editor == s && !(s is PopupBaseEdit p && p.IsPopupOpen)) CloseEditor(); };
      GridControl.Controls.Add(e);
      e.Focus();
    }
    public virtual void HideEditor()
    {
      var e = editor; if (e == null) return;
      editor = null;
      GridControl?.Controls.Remove(e);
      e.Dispose();
      GridControl?.Focus();
    }
    internal void CloseEditor()
    {
      var e = editor; if (e == null) return;
      var value = e.EditValue;
      if (!Equals(value, GetRowCellValue(editRow, editColumn))) SetRowCellValue(editRow, editColumn, value);
      HideEditor();
    }

    // ---- filter popup ----
    protected virtual XtraGrid.Columns.CheckedColumnFilterPopup CreateCheckedFilterPopup(GridColumn column, Control ownerControl, object creator) => new XtraGrid.Columns.CheckedColumnFilterPopup(this, column, ownerControl, creator);
    internal XtraGrid.Columns.CheckedColumnFilterPopup MakeFilterPopup(GridColumn column) => CreateCheckedFilterPopup(column, GridControl, this);
    internal virtual void OnFilterPopup(XtraGrid.Columns.CheckedColumnFilterPopup popup) { }
    internal void ApplyColumnFilter(GridColumn column, object[] values) { column.FilterInfo = new ColumnFilterInfo(column, values); RefreshData(); }
    internal bool HasFilter => Columns.Cast<GridColumn>().Any(c => c.FilterInfo?.Values != null);
    internal void ClearColumnsFilter() { foreach (GridColumn c in Columns) c.FilterInfo = new ColumnFilterInfo(); RefreshData(); }

    internal void BestFitColumn(GridColumn c)
    {
      var font = c.AppearanceCell.FontOr(GridControl?.Font ?? Control.DefaultFont);
      int w = TextRenderer.MeasureText(c.ViewCaption, c.AppearanceHeader.FontOr(font)).Width + 20;
      for (int i = 0; i < RowCount; i++) w = Math.Max(w, TextRenderer.MeasureText(GetDisplayText(i, c, GetRowCellValue(i, c)) ?? "", font).Width + 8);
      c.Width = w;
    }
  }

  public class CustomColumnDisplayTextEventArgs : EventArgs
  {
    internal CustomColumnDisplayTextEventArgs(GridColumn column, int rowHandle, object value, string text) { Column = column; RowHandle = rowHandle; Value = value; DisplayText = text; }
    public GridColumn Column { get; }
    public string DisplayText { get; set; }
    public int RowHandle { get; }
    public object Value { get; }
  }
  public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

  public class CustomDrawEventArgs : EventArgs
  {
    internal CustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance) { Cache = cache; Bounds = bounds; Appearance = appearance; }
    public GraphicsCache Cache { get; }
    public Graphics Graphics => Cache.Graphics;
    public Rectangle Bounds { get; }
    public bool Handled { get; set; }
    public AppearanceObject Appearance { get; }
  }

  public class CustomDrawObjectEventArgs : CustomDrawEventArgs
  {
    internal CustomDrawObjectEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, ObjectPainter painter, ObjectInfoArgs info) : base(cache, bounds, appearance) { Painter = painter; Info = info; }
    public ObjectPainter Painter { get; }
    internal ObjectInfoArgs Info { get; }
  }

  public class RowObjectCustomDrawEventArgs : CustomDrawObjectEventArgs
  {
    internal RowObjectCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, ObjectPainter painter, ObjectInfoArgs info, int rowHandle) : base(cache, bounds, appearance, painter, info) { RowHandle = rowHandle; }
    internal int RowHandle { get; }
  }

  public class RowCellCustomDrawEventArgs : CustomDrawEventArgs
  {
    internal RowCellCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, int rowHandle, GridColumn column, object value, string text, object cell)
      : base(cache, bounds, appearance) { RowHandle = rowHandle; Column = column; CellValue = value; DisplayText = text; Cell = cell; }
    public GridColumn Column { get; }
    public int RowHandle { get; }
    public object CellValue { get; }
    public string DisplayText { get; set; }
    public object Cell { get; }
  }
  public delegate void RowCellCustomDrawEventHandler(object sender, RowCellCustomDrawEventArgs e);

  public class CellValueChangedEventArgs : EventArgs
  {
    internal CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
    public GridColumn Column { get; }
    public int RowHandle { get; }
    public object Value { get; }
  }
  public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
}
