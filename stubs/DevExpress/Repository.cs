// Stand-in for the DevExpress WinForms suite (editor settings: repository items, editor registration,
// editor buttons, localizer): only the members the project's files use, written from their callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.ViewInfo;

namespace DevExpress.XtraEditors.Controls
{
  public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
  public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ellipsis, Combo, Delete, OK, Plus, Minus, SpinUp, SpinDown, DropDown }
  public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
  public enum EditValueChangedFiringMode { Default, Buffered }
  public enum BestFitMode { None, BestFit, BestFitResizePopup }
  public enum PictureStoreMode { Default, Image, ByteArray }
  public enum PictureSizeMode { Clip, Stretch, Zoom, StretchHorizontal, StretchVertical, Squeeze }
  public enum StringId { None, DateEditToday, DateEditClear, FilterOk, FilterCancel }

  public class EditorButton
  {
    public EditorButton() : this(ButtonPredefines.Combo) { }
    public EditorButton(ButtonPredefines kind) { Kind = kind; }
    internal ButtonPredefines Kind { get; set; }
    internal bool Visible { get; set; } = true;
  }

  public class EditorButtonCollection : CollectionBase
  {
    internal EditorButton this[int index] => (EditorButton)List[index];
    public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) List.Add(b); }
    internal void Assign(EditorButtonCollection source) { Clear(); foreach (EditorButton b in source) List.Add(new EditorButton(b.Kind) { Visible = b.Visible }); }
  }

  /// <summary>Items of a combo box; adding items refreshes the owner unless an update is pending.</summary>
  public class ComboBoxItemCollection : CollectionBase
  {
    internal event EventHandler Changed;
    int lockCount;
    internal object this[int index] => List[index];
    public void AddRange(ICollection items) { BeginUpdate(); foreach (var i in items) List.Add(i); EndUpdate(); }
    public object SyncRoot => InnerList.SyncRoot;
    internal int Add(object item) => List.Add(item);
    public void BeginUpdate() => lockCount++;
    public void EndUpdate() { if (--lockCount <= 0) { lockCount = 0; Changed?.Invoke(this, EventArgs.Empty); } }
    public int IndexOf(object item)
    {
      for (int i = 0; i < Count; i++) if (Equals(List[i], item)) return i;
      return -1;
    }
    protected override void OnClearComplete() { if (lockCount == 0) Changed?.Invoke(this, EventArgs.Empty); }
    protected override void OnInsertComplete(int index, object value) { if (lockCount == 0) Changed?.Invoke(this, EventArgs.Empty); }
  }

  public class LookUpColumnInfo
  {
    public LookUpColumnInfo(string fieldName) { FieldName = fieldName; }
    internal string FieldName { get; }
    public virtual HorzAlignment Alignment { get; set; }
    internal int Width;
  }

  public class LookUpColumnInfoCollection : CollectionBase
  {
    internal LookUpColumnInfo this[int index] => (LookUpColumnInfo)List[index];
    public void Add(LookUpColumnInfo column) => List.Add(column);
  }

  /// <summary>Texts the editors show; a subclass set as Active translates them.</summary>
  public class Localizer
  {
    static Localizer active;
    public static Localizer Active { get => active ?? (active = new Localizer()); set => active = value; }
    public virtual string GetLocalizedString(StringId id)
    {
      switch (id)
      {
        case StringId.DateEditToday: return "Today";
        case StringId.DateEditClear: return "Clear";
        case StringId.FilterOk: return "OK";
        case StringId.FilterCancel: return "Cancel";
        default: return "";
      }
    }
  }

  public class ChangingEventArgs : CancelEventArgs
  {
    public ChangingEventArgs(object newValue) { NewValue = newValue; }
    public object NewValue { get; set; }
  }
  public delegate void ChangingEventHandler(object sender, ChangingEventArgs e);

  public class SpinEventArgs : EventArgs
  {
    public SpinEventArgs(bool isSpinUp) { IsSpinUp = isSpinUp; }
    public bool IsSpinUp { get; }
    public bool Handled { get; set; }
  }
  public delegate void SpinEventHandler(object sender, SpinEventArgs e);

  public class EditorButtonPainter : Utils.Drawing.ObjectPainter { }

  public static class EditorButtonHelper
  {
    public static EditorButtonPainter GetPainter(BorderStyles style, UserLookAndFeel lookAndFeel) => new EditorButtonPainter();
  }
}

namespace DevExpress.XtraEditors.Registrator
{
  public class EditorClassInfo
  {
    public EditorClassInfo(string name, Type editorType, Type repositoryType, Type viewInfoType, BaseEditPainter painter, bool designTimeVisible)
    { Name = name; EditorType = editorType; RepositoryType = repositoryType; ViewInfoType = viewInfoType; }
    public EditorClassInfo(string name, Type editorType, Type repositoryType, Type viewInfoType, BaseEditPainter painter, bool designTimeVisible, Image image)
      : this(name, editorType, repositoryType, viewInfoType, painter, designTimeVisible) { }
    internal string Name { get; }
    internal Type EditorType { get; }
    internal Type RepositoryType { get; }
    internal Type ViewInfoType { get; }
  }

  /// <summary>Editors by name; registering a name again replaces the earlier entry.</summary>
  public class EditorClassInfoCollection : CollectionBase
  {
    public void Add(EditorClassInfo info)
    {
      var old = this[info.Name];
      if (old != null) List.Remove(old);
      List.Add(info);
    }
    internal EditorClassInfo this[string name]
    {
      get { foreach (EditorClassInfo i in List) if (i.Name == name) return i; return null; }
    }
    internal EditorClassInfo ByRepository(Type t)
    {
      foreach (EditorClassInfo i in List) if (i.RepositoryType == t) return i;
      return null;
    }
  }

  /// <summary>The registry that pairs each editor with its settings (repository item) and view info type.</summary>
  public class EditorRegistrationInfo
  {
    public static EditorRegistrationInfo Default { get; } = new EditorRegistrationInfo();
    public EditorClassInfoCollection Editors { get; } = new EditorClassInfoCollection();

    EditorRegistrationInfo()
    {
      void R(string n, Type e, Type r, Type v) => Editors.Add(new EditorClassInfo(n, e, r, v, null, true));
      R("TextEdit", typeof(TextEdit), typeof(Repository.RepositoryItemTextEdit), typeof(TextEditViewInfo));
      R("MemoEdit", typeof(MemoEdit), typeof(Repository.RepositoryItemMemoEdit), typeof(MemoEditViewInfo));
      R("ButtonEdit", typeof(ButtonEdit), typeof(Repository.RepositoryItemButtonEdit), typeof(ButtonEditViewInfo));
      R("ComboBoxEdit", typeof(ComboBoxEdit), typeof(Repository.RepositoryItemComboBox), typeof(ComboBoxViewInfo));
      R("LookUpEdit", typeof(LookUpEdit), typeof(Repository.RepositoryItemLookUpEdit), typeof(LookUpEditViewInfo));
      R("DateEdit", typeof(DateEdit), typeof(Repository.RepositoryItemDateEdit), typeof(DateEditViewInfo));
      R("TimeEdit", typeof(ButtonEdit), typeof(Repository.RepositoryItemTimeEdit), typeof(ButtonEditViewInfo));
      R("SpinEdit", typeof(SpinEdit), typeof(Repository.RepositoryItemSpinEdit), typeof(ButtonEditViewInfo));
      R("CheckEdit", typeof(CheckEdit), typeof(Repository.RepositoryItemCheckEdit), typeof(BaseEditViewInfo));
      R("PictureEdit", typeof(PictureEdit), typeof(Repository.RepositoryItemPictureEdit), typeof(BaseEditViewInfo));
      R("RadioGroup", typeof(RadioGroup), typeof(Repository.RepositoryItemRadioGroup), typeof(BaseEditViewInfo));
      R("PopupContainerEdit", typeof(PopupContainerEdit), typeof(Repository.RepositoryItemPopupContainerEdit), typeof(PopupContainerEditViewInfo));
      R("CheckedComboBoxEdit", typeof(PopupContainerEdit), typeof(Repository.RepositoryItemCheckedComboBoxEdit), typeof(PopupContainerEditViewInfo));
      R("FilterComboBox", typeof(XtraGrid.Views.Base.CheckedColumnFilterPopup.FilterComboBox),
       typeof(XtraGrid.Views.Base.CheckedColumnFilterPopup.RepositoryItemFilterComboBox), typeof(PopupContainerEditViewInfo));
    }

    /// <summary>The registered name of a stand-in type or its nearest stand-in base.</summary>
    internal static Type OwnType(Type t)
    {
      while (t.Assembly != typeof(EditorRegistrationInfo).Assembly) t = t.BaseType;
      return t;
    }
  }
}

namespace DevExpress.XtraEditors.Repository
{
  /// <summary>The settings of one editor. Editors take theirs from the item registered under their EditorTypeName.</summary>
  public class RepositoryItem : Component, ISupportInitialize
  {
    int updateCount; bool readOnly, autoHeight = true; BorderStyles borderStyle;
    internal event EventHandler PropertiesChanged;

    public RepositoryItem()
    {
      foreach (var a in new[] { Appearance, AppearanceDisabled, AppearanceReadOnly, AppearanceFocused })
        a.Changed += (s, e) => OnPropertiesChanged();
    }

    public void BeginInit() => BeginUpdate();
    public void EndInit() => EndUpdate();
    public virtual void BeginUpdate() => updateCount++;
    public virtual void EndUpdate() { if (--updateCount <= 0) { updateCount = 0; OnPropertiesChanged(); } }
    internal void OnPropertiesChanged() { if (updateCount == 0) PropertiesChanged?.Invoke(this, EventArgs.Empty); }

    public virtual AppearanceObject Appearance { get; } = new AppearanceObject();
    public virtual AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
    public virtual AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
    internal AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
    public virtual UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    public virtual bool AutoHeight { get => autoHeight; set { autoHeight = value; OnPropertiesChanged(); } }
    public virtual string Name { get; set; }
    public virtual bool ReadOnly { get => readOnly; set { readOnly = value; OnPropertiesChanged(); } }
    public virtual BorderStyles BorderStyle { get => borderStyle; set { borderStyle = value; OnPropertiesChanged(); } }
    public virtual EditValueChangedFiringMode EditValueChangedFiringMode { get; set; }
    public virtual FormatInfo DisplayFormat { get; } = new FormatInfo();

    public virtual string EditorTypeName =>
      EditorRegistrationInfo.Default.Editors.ByRepository(EditorRegistrationInfo.OwnType(GetType()))?.Name ?? "TextEdit";

    /// <summary>Creates the editor registered for this item and gives it these settings.</summary>
    public virtual BaseEdit CreateEditor()
    {
      var info = EditorRegistrationInfo.Default.Editors[EditorTypeName];
      var edit = (BaseEdit)Activator.CreateInstance(info?.EditorType ?? typeof(TextEdit));
      edit.Properties.Assign(this);
      return edit;
    }

    public virtual void Assign(RepositoryItem item)
    {
      if (item == null || item == this) return;
      BeginUpdate();
      Appearance.Assign(item.Appearance); AppearanceDisabled.Assign(item.AppearanceDisabled);
      AppearanceReadOnly.Assign(item.AppearanceReadOnly); AppearanceFocused.Assign(item.AppearanceFocused);
      LookAndFeel.Assign(item.LookAndFeel);
      readOnly = item.ReadOnly; autoHeight = item.AutoHeight; borderStyle = item.BorderStyle;
      DisplayFormat.FormatString = item.DisplayFormat.FormatString; DisplayFormat.FormatType = item.DisplayFormat.FormatType; DisplayFormat.Format = item.DisplayFormat.Format;
      EndUpdate();
    }

    internal virtual string GetDisplayText(object value) => DisplayFormat.GetDisplayText(value);
  }

  public class RepositoryItemTextEdit : RepositoryItem
  {
    string nullText = "";
    public virtual bool ValidateOnEnterKey { get; set; }
    public virtual string NullText { get => nullText; set { nullText = value ?? ""; OnPropertiesChanged(); } }
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemTextEdit t) { nullText = t.NullText; ValidateOnEnterKey = t.ValidateOnEnterKey; }
    }
  }

  public class RepositoryItemMemoEdit : RepositoryItemTextEdit
  {
    public virtual AccessibleRole AccessibleRole { get; set; }
    public virtual bool AllowFocused { get; set; } = true;
    public virtual ScrollBars ScrollBars { get; set; } = ScrollBars.Vertical;
  }

  public class RepositoryItemButtonEdit : RepositoryItemTextEdit
  {
    TextEditStyles style;
    public virtual EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
    public virtual TextEditStyles TextEditStyle { get => style; set { style = value; OnPropertiesChanged(); } }
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemButtonEdit b) { Buttons.Assign(b.Buttons); style = b.TextEditStyle; }
    }
  }

  public class RepositoryItemPopupBase : RepositoryItemButtonEdit
  {
    public virtual AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
    public virtual Size PopupFormMinSize { get; set; }
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemPopupBase p) { AppearanceDropDown.Assign(p.AppearanceDropDown); PopupFormMinSize = p.PopupFormMinSize; }
    }
  }

  public class RepositoryItemPopupBaseAutoSearchEdit : RepositoryItemPopupBase { }

  public class RepositoryItemComboBox : RepositoryItemPopupBaseAutoSearchEdit
  {
    public RepositoryItemComboBox() { Items.Changed += (s, e) => OnPropertiesChanged(); }
    public virtual bool AutoComplete { get; set; } = true;
    public virtual ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
    internal int DropDownRows = 7;
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemComboBox c) { Items.BeginUpdate(); Items.Clear(); foreach (var i in c.Items) Items.Add(i); Items.EndUpdate(); AutoComplete = c.AutoComplete; }
    }
  }

  /// <summary>Settings of a lookup: the rows come from DataSource; ValueMember gives the edit value, DisplayMember the text.</summary>
  public class RepositoryItemLookUpEditBase : RepositoryItemPopupBaseAutoSearchEdit
  {
    object dataSource; string displayMember = "", valueMember = "";
    public virtual object DataSource { get => dataSource; set { if (dataSource == value) return; dataSource = value; OnDataSourceChanged(); OnPropertiesChanged(); } }
    public virtual string DisplayMember { get => displayMember; set { displayMember = value ?? ""; OnPropertiesChanged(); } }
    public virtual string ValueMember
    {
      get => valueMember;
      set { var old = valueMember; valueMember = value ?? ""; if (old != valueMember) OnValueMemberChanged(old, valueMember); OnPropertiesChanged(); }
    }
    public virtual int DropDownRows { get; set; } = 7;
    public virtual BestFitMode BestFitMode { get; set; }
    protected virtual void OnDataSourceChanged() { }
    protected virtual void OnValueMemberChanged(string oldValue, string newValue) { }

    internal IList Rows => ListSource.GetList(dataSource);
    public int GetDataSourceRowCount() => Rows.Count;
    internal object GetValue(object row) => ListSource.GetValue(row, valueMember);
    internal string GetText(object row, string member) => DisplayFormat.GetDisplayText(ListSource.GetValue(row, string.IsNullOrEmpty(member) ? displayMember : member));
    internal int IndexOfValue(object value)
    {
      var rows = Rows;
      for (int i = 0; i < rows.Count; i++) if (Equals(GetValue(rows[i]), value)) return i;
      return -1;
    }
    internal override string GetDisplayText(object value)
    {
      int i = IndexOfValue(value);
      return i < 0 ? (value == null ? NullText : "") : GetText(Rows[i], null);
    }

    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemLookUpEditBase l)
      { dataSource = l.DataSource; displayMember = l.DisplayMember; valueMember = l.ValueMember; DropDownRows = l.DropDownRows; BestFitMode = l.BestFitMode; }
    }
  }

  public class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
  {
    public virtual LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
    public virtual bool ShowFooter { get; set; } = true;
    public virtual bool ShowHeader { get; set; } = true;
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemLookUpEdit l) { Columns.Clear(); foreach (LookUpColumnInfo c in l.Columns) Columns.Add(c); ShowFooter = l.ShowFooter; ShowHeader = l.ShowHeader; }
    }
  }

  public class RepositoryItemTimeEdit : RepositoryItemButtonEdit { }

  public class RepositoryItemDateEdit : RepositoryItemPopupBase
  {
    public RepositoryItemDateEdit() { DisplayFormat.FormatType = FormatType.DateTime; DisplayFormat.FormatString = "d"; }
    public virtual RepositoryItemTimeEdit VistaTimeProperties { get; } = new RepositoryItemTimeEdit();
    public virtual bool ShowClear { get; set; } = true;
    public event Calendar.CustomDrawDayNumberCellEventHandler DrawItem;
    protected virtual bool IsVistaDisplayMode() => false;
    protected virtual void RaiseCustomDrawDayNumberCell(Calendar.CustomDrawDayNumberCellEventArgs e) => DrawItem?.Invoke(this, e);
    internal void CustomDrawDayNumberCell(Calendar.CustomDrawDayNumberCellEventArgs e) => RaiseCustomDrawDayNumberCell(e);
    internal bool VistaMode => IsVistaDisplayMode();
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemDateEdit d) { ShowClear = d.ShowClear; DrawItem = d.DrawItem; }
    }
  }

  public class RepositoryItemPopupContainerEdit : RepositoryItemPopupBase
  {
    public virtual PopupContainerControl PopupControl { get; set; }
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemPopupContainerEdit p) PopupControl = p.PopupControl;
    }
  }

  /// <summary>A drop-down of checked items; Popup is raised each time its list opens.</summary>
  public class RepositoryItemCheckedComboBoxEdit : RepositoryItemPopupContainerEdit
  {
    public event EventHandler Popup;
    internal void RaisePopup(object sender) => Popup?.Invoke(sender, EventArgs.Empty);
  }

  public class RepositoryItemBaseSpinEdit : RepositoryItemButtonEdit { }

  /// <summary>Spin settings: each step adds Increment; MinValue and MaxValue bound the value unless both are zero.</summary>
  public class RepositoryItemSpinEdit : RepositoryItemBaseSpinEdit
  {
    public decimal Increment { get; set; } = 1;
    public decimal MinValue { get; set; }
    public decimal MaxValue { get; set; }
    internal decimal Clamp(decimal v) => MinValue == 0 && MaxValue == 0 ? v : Math.Max(MinValue, Math.Min(MaxValue, v));
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemSpinEdit s) { Increment = s.Increment; MinValue = s.MinValue; MaxValue = s.MaxValue; }
    }
  }

  public class RepositoryItemCheckEdit : RepositoryItem { }

  public class RepositoryItemPictureEdit : RepositoryItem
  {
    public virtual PictureStoreMode PictureStoreMode { get; set; }
    public virtual bool ShowMenu { get; set; } = true;
    public virtual PictureSizeMode SizeMode { get; set; }
    public override void Assign(RepositoryItem item)
    {
      base.Assign(item);
      if (item is RepositoryItemPictureEdit p) { PictureStoreMode = p.PictureStoreMode; ShowMenu = p.ShowMenu; SizeMode = p.SizeMode; }
    }
  }

  public class RepositoryItemRadioGroup : RepositoryItem { }

  /// <summary>Reads rows and fields of any data source: DataTable/DataSet (through their views), IList, other enumerables.</summary>
  internal static class ListSource
  {
    internal static IList GetList(object source, string member = "")
    {
      if (source == null) return new object[0];
      var list = ListBindingHelper.GetList(source, member ?? "");
      if (list is IList l) return l;
      var copy = new ArrayList();
      if (list is IEnumerable e) foreach (var o in e) copy.Add(o);
      return copy;
    }

    internal static object GetValue(object row, string field)
    {
      if (row == null) return null;
      if (string.IsNullOrEmpty(field)) return row;
      if (row is System.Data.DataRowView v) return v.Row.Table.Columns.Contains(field) ? v[field] : null;
      if (row is System.Data.DataRow r) return r.Table.Columns.Contains(field) ? r[field] : null;
      return TypeDescriptor.GetProperties(row).Find(field, true)?.GetValue(row);
    }

    internal static void SetValue(object row, string field, object value)
    {
      if (row is System.Data.DataRowView v) v[field] = value ?? DBNull.Value;
      else if (row is System.Data.DataRow r) r[field] = value ?? DBNull.Value;
      else
      {
        var p = row == null ? null : TypeDescriptor.GetProperties(row).Find(field, true);
        if (p != null && !p.IsReadOnly) p.SetValue(row, value == null || p.PropertyType.IsInstanceOfType(value) ? value : Convert.ChangeType(value, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType));
      }
    }

    internal static string[] FieldNames(IList list)
    {
      if (list is System.Data.DataView dv) { var n = new List<string>(); foreach (System.Data.DataColumn c in dv.Table.Columns) n.Add(c.ColumnName); return n.ToArray(); }
      var names = new List<string>();
      foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(list)) names.Add(p.Name);
      return names.ToArray();
    }
  }
}
