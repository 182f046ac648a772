// Stand-in for the DevExpress WinForms suite (utilities, drawing, menus, look and feel, skins):
// only the members the project's files use, written from their callers, on plain WinForms and GDI+.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils.Drawing;

namespace DevExpress.Data
{
  public enum ColumnSortOrder { None, Ascending, Descending }
  public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
}

namespace DevExpress.Utils
{
  public enum HorzAlignment { Default, Near, Center, Far }
  public enum WordWrap { Default, Wrap, NoWrap }
  public enum FormatType { None, Numeric, DateTime, Custom }
  public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }

  public class AppearanceOptions
  {
    internal AppearanceObject Owner;
    bool back, fore, font, border, text;
    public virtual bool UseBackColor { get => back; set { if (back == value) return; back = value; Owner?.OnChanged(); } }
    public virtual bool UseForeColor { get => fore; set { if (fore == value) return; fore = value; Owner?.OnChanged(); } }
    public virtual bool UseFont { get => font; set { if (font == value) return; font = value; Owner?.OnChanged(); } }
    public virtual bool UseBorderColor { get => border; set { if (border == value) return; border = value; Owner?.OnChanged(); } }
    public virtual bool UseTextOptions { get => text; set { if (text == value) return; text = value; Owner?.OnChanged(); } }
  }

  public class TextOptions
  {
    internal AppearanceObject Owner;
    HorzAlignment h; WordWrap wrap;
    public HorzAlignment HAlignment { get => h; set { h = value; Set(); } }
    public WordWrap WordWrap { get => wrap; set { wrap = value; Set(); } }
    void Set() { if (Owner != null) Owner.Options.UseTextOptions = true; }
  }

  /// <summary>Colours, font and text layout of one painted element. Setting a value also marks it as used.</summary>
  public class AppearanceObject : ICloneable, IDisposable
  {
    Color back, back2, border, fore; Font font; LinearGradientMode mode;
    internal event EventHandler Changed;

    public AppearanceObject()
    {
      Options = new AppearanceOptions { Owner = this };
      TextOptions = new TextOptions { Owner = this };
    }

    public virtual Color BackColor { get => back; set { back = value; Options.UseBackColor = true; } }
    public virtual Color BackColor2 { get => back2; set { back2 = value; OnChanged(); } }
    public virtual Color BorderColor { get => border; set { border = value; Options.UseBorderColor = true; } }
    public virtual Color ForeColor { get => fore; set { fore = value; Options.UseForeColor = true; } }
    public virtual Font Font { get => font ?? Control.DefaultFont; set { font = value; Options.UseFont = true; } }
    public virtual LinearGradientMode GradientMode { get => mode; set { mode = value; OnChanged(); } }
    public AppearanceOptions Options { get; }
    public TextOptions TextOptions { get; }

    internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

    public virtual void Assign(AppearanceObject source)
    {
      if (source == null) return;
      back = source.back; back2 = source.back2; border = source.border; fore = source.fore; font = source.font; mode = source.mode;
      TextOptions.HAlignment = source.TextOptions.HAlignment; TextOptions.WordWrap = source.TextOptions.WordWrap;
      var o = source.Options;
      Options.UseBackColor = o.UseBackColor; Options.UseForeColor = o.UseForeColor; Options.UseFont = o.UseFont;
      Options.UseBorderColor = o.UseBorderColor; Options.UseTextOptions = o.UseTextOptions;
    }

    public virtual object Clone() { var a = new AppearanceObject(); a.Assign(this); return a; }
    public void Dispose() { }

    /// <summary>Merges a chain of appearances: for each value the first one that uses it wins, then the first that holds one.</summary>
    internal static AppearanceObject Combine(params AppearanceObject[] chain)
    {
      var r = new AppearanceObject();
      AppearanceObject Pick(Func<AppearanceObject, bool> use, Func<AppearanceObject, bool> has)
      {
        foreach (var a in chain) if (a != null && use(a)) return a;
        foreach (var a in chain) if (a != null && has(a)) return a;
        return null;
      }
      var b = Pick(a => a.Options.UseBackColor, a => !a.back.IsEmpty);
      if (b != null) { r.back = b.back; r.back2 = b.back2; r.mode = b.mode; }
      r.fore = Pick(a => a.Options.UseForeColor, a => !a.fore.IsEmpty)?.fore ?? Color.Empty;
      r.border = Pick(a => a.Options.UseBorderColor, a => !a.border.IsEmpty)?.border ?? Color.Empty;
      r.font = Pick(a => a.Options.UseFont, a => a.font != null)?.font;
      var t = Pick(a => a.Options.UseTextOptions, a => false);
      if (t != null) { r.TextOptions.HAlignment = t.TextOptions.HAlignment; r.TextOptions.WordWrap = t.TextOptions.WordWrap; }
      r.Options.UseTextOptions = false;
      return r;
    }

    internal Color ForeOr(Color c) => fore.IsEmpty ? c : fore;
    internal Font FontOr(Font f) => font ?? f;
    internal Color BackOr(Color c) => back.IsEmpty ? c : back;

    public virtual void DrawBackground(GraphicsCache cache, Rectangle bounds)
    {
      if (back.IsEmpty || bounds.Width <= 0 || bounds.Height <= 0) return;
      if (!back2.IsEmpty && back2 != back)
        using (var br = new LinearGradientBrush(bounds, back, back2, mode)) cache.Graphics.FillRectangle(br, bounds);
      else
        using (var br = new SolidBrush(back)) cache.Graphics.FillRectangle(br, bounds);
    }

    public virtual void DrawString(GraphicsCache cache, string text, Rectangle bounds)
    {
      using (var br = new SolidBrush(ForeOr(SystemColors.WindowText))) DrawString(cache, text, bounds, br);
    }

    public virtual void DrawString(GraphicsCache cache, string text, Rectangle bounds, Brush foreBrush)
    {
      using (var sf = GetStringFormat()) cache.Graphics.DrawString(text ?? "", Font, foreBrush, bounds, sf);
    }

    public virtual StringFormat GetStringFormat()
    {
      var sf = new StringFormat { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter };
      var h = TextOptions.HAlignment;
      sf.Alignment = h == HorzAlignment.Center ? StringAlignment.Center : h == HorzAlignment.Far ? StringAlignment.Far : StringAlignment.Near;
      if (TextOptions.WordWrap != WordWrap.Wrap) sf.FormatFlags |= StringFormatFlags.NoWrap;
      return sf;
    }
  }

  public class AppearanceObjectEx : AppearanceObject { }

  /// <summary>How a value becomes display text: a .NET format string (plain or composite) and a format provider.</summary>
  public class FormatInfo
  {
    public string FormatString { get; set; } = "";
    public FormatType FormatType { get; set; }
    public IFormatProvider Format { get; set; }

    internal string GetDisplayText(object value)
    {
      if (value == null || value is DBNull) return "";
      var provider = Format ?? CultureInfo.CurrentCulture;
      if (FormatType != FormatType.None && !string.IsNullOrEmpty(FormatString))
      {
        if (FormatString.Contains("{0")) return string.Format(provider, FormatString, value);
        if (value is IFormattable f) return f.ToString(FormatString, provider);
      }
      return Convert.ToString(value, provider);
    }
  }

  /// <summary>Hints over controls; the project only hides them.</summary>
  public class ToolTipController : Component { public virtual void HideHint() { } }

  public class DXMouseEventArgs : MouseEventArgs
  {
    public DXMouseEventArgs(MouseButtons buttons, int clicks, int x, int y, int delta) : base(buttons, clicks, x, y, delta) { }
    public bool Handled { get; set; }
    public static DXMouseEventArgs GetMouseArgs(MouseEventArgs e) => e as DXMouseEventArgs ?? new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta);
  }
}

namespace DevExpress.Utils.Drawing
{
  public enum ObjectState { Normal = 0, Hot = 1, Pressed = 2, Disabled = 4, Selected = 8 }

  public class GraphicsPaint
  {
    public virtual void FillRectangle(Graphics g, Brush brush, Rectangle r) => g.FillRectangle(brush, r);
    public virtual void FillPolygon(Graphics g, Brush brush, Point[] points) => g.FillPolygon(brush, points);
  }

  /// <summary>Wraps the Graphics a painter draws on.</summary>
  public class GraphicsCache : IDisposable
  {
    public GraphicsCache(Graphics g) { Graphics = g; }
    public Graphics Graphics { get; }
    public GraphicsPaint Paint { get; } = new GraphicsPaint();
    public void Dispose() { }
    public void FillRectangle(Brush brush, Rectangle r) => Graphics.FillRectangle(brush, r);
    public void DrawRectangle(Pen pen, Rectangle r) => Graphics.DrawRectangle(pen, r.X, r.Y, r.Width - 1, r.Height - 1);
    public void DrawString(string s, Font font, Brush brush, Rectangle r, StringFormat format) => Graphics.DrawString(s, font, brush, r, format);
  }

  /// <summary>Lends a Graphics when the caller has none (a screen-compatible one is made and later released).</summary>
  public class GraphicsInfo
  {
    Bitmap bmp; Graphics own;
    public Graphics AddGraphics(Graphics g)
    {
      if (g != null) return g;
      if (own == null) { bmp = new Bitmap(1, 1); own = Graphics.FromImage(bmp); }
      return own;
    }
    public void ReleaseGraphics() { own?.Dispose(); bmp?.Dispose(); own = null; bmp = null; }
  }

  public class ObjectInfoArgs
  {
    Graphics graphics;
    public ObjectInfoArgs() { }
    public virtual Rectangle Bounds { get; set; }
    public virtual GraphicsCache Cache { get; set; }
    public virtual Graphics Graphics { get => graphics ?? Cache?.Graphics; set => graphics = value; }
    public virtual ObjectState State { get; set; }
  }

  public class StyleObjectInfoArgs : ObjectInfoArgs
  {
    public StyleObjectInfoArgs() { }
    public StyleObjectInfoArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance) { Cache = cache; Bounds = bounds; Appearance = appearance ?? Appearance; }
    public virtual AppearanceObject Appearance { get; set; } = new AppearanceObject();
  }

  public class BorderObjectInfoArgs : StyleObjectInfoArgs
  {
    public BorderObjectInfoArgs(GraphicsCache cache, AppearanceObject appearance, Rectangle bounds) : base(cache, bounds, appearance) { }
  }

  /// <summary>Draws one kind of element from its info args.</summary>
  public class ObjectPainter
  {
    public virtual void DrawObject(ObjectInfoArgs e) { }
    public static void DrawObject(GraphicsCache cache, ObjectPainter painter, ObjectInfoArgs e)
    {
      if (painter == null || e == null) return;
      e.Cache = cache;
      painter.DrawObject(e);
    }
    public virtual Rectangle CalcObjectBounds(ObjectInfoArgs e) => e.Bounds;
    public virtual Rectangle CalcBoundsByClientRectangle(ObjectInfoArgs e) => e.Bounds;
  }

  /// <summary>Draws a border of the given width in the appearance's border colour.</summary>
  public class BorderPainter : ObjectPainter
  {
    internal int Width;
    internal BorderPainter(int width) { Width = width; }
    public override void DrawObject(ObjectInfoArgs e)
    {
      if (Width == 0) return;
      var c = (e as StyleObjectInfoArgs)?.Appearance.BorderColor ?? Color.Empty;
      var r = e.Bounds;
      using (var p = new Pen(c.IsEmpty ? SystemColors.ControlDark : c))
        for (int i = 0; i < Width; i++) e.Graphics.DrawRectangle(p, r.X + i, r.Y + i, r.Width - 1 - 2 * i, r.Height - 1 - 2 * i);
    }
    public override Rectangle CalcBoundsByClientRectangle(ObjectInfoArgs e) { var r = e.Bounds; r.Inflate(Width, Width); return r; }
  }

  public static class BorderHelper
  {
    public static BorderPainter GetPainter(DevExpress.XtraEditors.Controls.BorderStyles style) =>
      new BorderPainter(style == XtraEditors.Controls.BorderStyles.NoBorder ? 0 : style == XtraEditors.Controls.BorderStyles.Style3D ? 2 : 1);
  }

  /// <summary>Draws a check box; Pressed or Selected state means checked.</summary>
  internal class CheckPainter : ObjectPainter
  {
    public override void DrawObject(ObjectInfoArgs e)
    {
      if (e.Bounds.Width <= 0) return;
      ControlPaint.DrawCheckBox(e.Graphics, e.Bounds, (e.State & (ObjectState.Pressed | ObjectState.Selected)) != 0 ? ButtonState.Checked | ButtonState.Flat : ButtonState.Flat);
    }
  }

  public static class CheckPainterHelper
  {
    public static ObjectPainter GetPainter(DevExpress.LookAndFeel.UserLookAndFeel lookAndFeel) => new CheckPainter();
  }

  public class DrawElementInfo
  {
    public ObjectPainter ElementPainter { get; set; }
    public ObjectInfoArgs ElementInfo { get; set; }
  }

  /// <summary>Colours used to paint disabled editors.</summary>
  public static class BackgroundPaintHelper
  {
    public static Color DefaultDisabledColor { get; set; } = SystemColors.Control;
  }
}

namespace DevExpress.Utils.Menu
{
  public class DXMenuItem
  {
    public DXMenuItem() { }
    public DXMenuItem(string caption, EventHandler click) { Caption = caption; if (click != null) Click += click; }
    public virtual string Caption { get; set; }
    public virtual bool Enabled { get; set; } = true;
    public virtual Image Image { get; set; }
    public event EventHandler Click;
    public virtual void GenerateClickEvent() { if (Enabled) Click?.Invoke(this, EventArgs.Empty); }
  }

  public class DXMenuItemCollection : CollectionBase
  {
    public DXMenuItem this[int index] => (DXMenuItem)List[index];
    public void Add(DXMenuItem item) => List.Add(item);
  }

  public class DXSubMenuItem : DXMenuItem
  {
    public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();

    /// <summary>Shows the items as a context menu strip; a click generates the item's click.</summary>
    internal void ShowAsStrip(Control owner, Point location)
    {
      var strip = new ContextMenuStrip();
      foreach (DXMenuItem item in Items)
      {
        var i = item;
        strip.Items.Add(new ToolStripMenuItem(i.Caption, i.Image, (s, e) => i.GenerateClickEvent()) { Enabled = i.Enabled });
      }
      strip.Closed += (s, e) => strip.BeginInvoke((Action)strip.Dispose);
      strip.Show(owner, location);
    }
  }

  public class DXPopupMenu : DXSubMenuItem { }
}

namespace DevExpress.Utils.Controls
{
  public class BaseOptionChangedEventArgs : EventArgs
  {
    public BaseOptionChangedEventArgs(string name, object oldValue, object newValue) { }
  }

  /// <summary>A set of options; Assign copies every read/write option the source shares with this set.</summary>
  public class BaseOptions
  {
    public virtual void Assign(BaseOptions options)
    {
      if (options == null) return;
      foreach (var p in options.GetType().GetProperties())
      {
        var mine = GetType().GetProperty(p.Name);
        if (p.CanRead && p.CanWrite && mine != null && mine.CanWrite && mine.PropertyType == p.PropertyType && p.GetIndexParameters().Length == 0)
          mine.SetValue(this, p.GetValue(options));
      }
    }
    protected virtual void OnChanged(BaseOptionChangedEventArgs e) { }
  }
}

namespace DevExpress.Utils.Serializing
{
  [AttributeUsage(AttributeTargets.Property)]
  public class XtraSerializablePropertyAttribute : Attribute { }
}

namespace DevExpress.LookAndFeel
{
  public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

  public interface ISupportLookAndFeel { UserLookAndFeel LookAndFeel { get; } }

  /// <summary>Look and feel settings; Style3D gives raised 3D buttons and borders, the other styles flat ones.</summary>
  public class UserLookAndFeel
  {
    public static UserLookAndFeel Default { get; } = new UserLookAndFeel();
    public virtual bool UseDefaultLookAndFeel { get; set; } = true;
    public virtual LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Flat;
    public virtual bool UseWindowsXPTheme { get; set; }
    public virtual void Assign(UserLookAndFeel source)
    {
      UseDefaultLookAndFeel = source.UseDefaultLookAndFeel; Style = source.Style; UseWindowsXPTheme = source.UseWindowsXPTheme;
    }
    internal LookAndFeelStyle ActiveStyle => UseDefaultLookAndFeel && this != Default ? Default.Style : Style;
  }
}

namespace DevExpress.Skins
{
  public class SkinElement { internal string Name; }

  public class Skin
  {
    readonly Hashtable elements = new Hashtable();
    public SkinElement this[string elementName] => (SkinElement)(elements[elementName] ?? (elements[elementName] = new SkinElement { Name = elementName }));
  }

  public class GridSkins
  {
    public static string SkinSmartFilterButton = "SmartFilterButton";
    static readonly Skin skin = new Skin();
    public static Skin GetSkin(DevExpress.LookAndFeel.UserLookAndFeel lookAndFeel) => skin;
  }

  public class SkinElementInfo : ObjectInfoArgs
  {
    public SkinElementInfo(SkinElement element, Rectangle bounds) { Bounds = bounds; }
    public int ImageIndex { get; set; }
  }

  /// <summary>Draws skin elements as simple glyphs (the filter button as a funnel).</summary>
  public class SkinElementPainter : ObjectPainter
  {
    public static SkinElementPainter Default { get; } = new SkinElementPainter();
    public override void DrawObject(ObjectInfoArgs e)
    {
      var r = e.Bounds;
      if (r.Width <= 2 || r.Height <= 2) return;
      var pts = new[] { new Point(r.Left, r.Top), new Point(r.Right, r.Top), new Point(r.Left + r.Width / 2 + 1, r.Top + r.Height / 2),
               new Point(r.Left + r.Width / 2 + 1, r.Bottom), new Point(r.Left + r.Width / 2 - 1, r.Bottom), new Point(r.Left + r.Width / 2 - 1, r.Top + r.Height / 2) };
      e.Graphics.FillPolygon(SystemBrushes.ControlDarkDark, pts);
    }
  }
}
