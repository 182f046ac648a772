// Stand-in for the Telerik UI for WinForms element model (no registry serves the suite). Own code,
// written from the project's callers: a small tree of elements that lay themselves out, paint on a
// plain WinForms control and raise Click/MouseEnter/MouseLeave. Only the members 009 uses.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    public enum GradientStyles { Solid, Linear }
    public enum ElementVisibility { Visible, Hidden, Collapsed }
    public enum BorderBoxStyle { SingleBorder, FourBorders }
    public enum SizingMode { None }

    /// <summary>Property bag: a change repaints the control that hosts the element.</summary>
    public class RadObject
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        protected T G<T>(T fallback = default, [CallerMemberName] string name = null) =>
            values.TryGetValue(name, out var v) ? (T)v : fallback;
        protected bool Has(string name) => values.ContainsKey(name);
        protected void S(object value, [CallerMemberName] string name = null)
        {
            if (values.TryGetValue(name, out var old) && Equals(old, value)) return;
            values[name] = value;
            OnPropertyChanged(name);
        }
        protected virtual void OnPropertyChanged(string name) { }
    }

    public class RadElement : RadObject
    {
        internal Control host;
        internal Rectangle Bounds;

        public RadElement() { Children = new RadElementCollection(this); }
        public RadElement Parent { get; internal set; }
        internal Control Host => host ?? Parent?.Host;
        public virtual RadElementCollection Children { get; }
        public virtual ElementVisibility Visibility { get => G(ElementVisibility.Visible); set => S(value); }
        public virtual Padding Margin { get => G(Padding.Empty); set => S(value); }
        public virtual bool AutoSize { get => G(true); set => S(value); }
        public virtual bool StretchHorizontally { get => G(true); set => S(value); }
        public virtual bool StretchVertically { get => G(true); set => S(value); }
        public virtual string Class { get => G<string>(); set => S(value); }
        public virtual object Tag { get; set; }
        /// <summary>Read: the laid-out size. Set: the size used when AutoSize is off.</summary>
        public virtual Size Size { get => Bounds.Size; set => S(value, "RequestedSize"); }

        public event EventHandler Click;
        public event EventHandler MouseEnter;
        public event EventHandler MouseLeave;
        internal void RaiseClick() => Click?.Invoke(this, EventArgs.Empty);
        internal void RaiseMouse(bool enter) => (enter ? MouseEnter : MouseLeave)?.Invoke(this, EventArgs.Empty);

        /// <summary>Every descendant of the type, depth first.</summary>
        public virtual List<RadElement> GetChildrenByType(Type type)
        {
            var found = new List<RadElement>();
            foreach (var c in Children)
            {
                if (type.IsInstanceOfType(c)) found.Add(c);
                found.AddRange(c.GetChildrenByType(type));
            }
            return found;
        }

        public virtual bool HitTest(Point point) => Visibility == ElementVisibility.Visible && Bounds.Contains(point);

        protected override void OnPropertyChanged(string name) => Host?.Invalidate();
        internal IEnumerable<RadElement> Descendants() => Children.SelectMany(c => new[] { c }.Concat(c.Descendants()));

        internal virtual Size Measure()
        {
            if (Visibility == ElementVisibility.Collapsed) return Size.Empty;
            if (!AutoSize && Has("RequestedSize")) return G(Size.Empty, "RequestedSize");
            var s = MeasureContent();
            foreach (var c in Children)
            {
                var d = c.Measure();
                s = new Size(Math.Max(s.Width, d.Width + c.Margin.Horizontal), Math.Max(s.Height, d.Height + c.Margin.Vertical));
            }
            return s;
        }
        internal virtual Size MeasureContent() => Size.Empty;

        internal void Arrange(Rectangle r)
        {
            Bounds = r;
            ArrangeChildren(r);
        }
        /// <summary>Default layout: every child over the whole area, centred where it does not stretch.</summary>
        internal virtual void ArrangeChildren(Rectangle r)
        {
            foreach (var c in Children) c.Arrange(Place(c, r));
        }
        internal static Rectangle Place(RadElement c, Rectangle r)
        {
            if (c.Visibility == ElementVisibility.Collapsed) return Rectangle.Empty;
            r = Deflate(r, c.Margin);
            var d = c.Measure();
            int w = c.StretchHorizontally ? r.Width : Math.Min(d.Width, r.Width);
            int h = c.StretchVertically ? r.Height : Math.Min(d.Height, r.Height);
            return new Rectangle(r.X + (r.Width - w) / 2, r.Y + (r.Height - h) / 2, w, h);
        }
        internal static Rectangle Deflate(Rectangle r, Padding p) =>
            new Rectangle(r.X + p.Left, r.Y + p.Top, Math.Max(0, r.Width - p.Horizontal), Math.Max(0, r.Height - p.Vertical));

        internal void Paint(Graphics g)
        {
            if (Visibility != ElementVisibility.Visible || Bounds.Width <= 0 || Bounds.Height <= 0) return;
            PaintSelf(g);
            foreach (var c in Children) c.Paint(g);
            PaintOverlay(g);
        }
        internal virtual void PaintSelf(Graphics g) { }
        internal virtual void PaintOverlay(Graphics g) { }

        internal static bool Shown(Color c) => !c.IsEmpty && c.A > 0;
    }

    public class RadElementCollection : Collection<RadElement>
    {
        readonly RadElement owner;
        internal RadElementCollection(RadElement owner) { this.owner = owner; }
        protected override void InsertItem(int index, RadElement item)
        {
            item.Parent?.Children.Remove(item);
            item.Parent = owner;
            base.InsertItem(index, item);
            owner.Host?.Invalidate();
        }
        protected override void RemoveItem(int index)
        {
            this[index].Parent = null;
            base.RemoveItem(index);
            owner.Host?.Invalidate();
        }
        protected override void ClearItems()
        {
            foreach (var e in this) e.Parent = null;
            base.ClearItems();
            owner.Host?.Invalidate();
        }
    }

    public class VisualElement : RadElement
    {
        /// <summary>Font and ForeColor fall back to the parent, then to the hosting control.</summary>
        public virtual Font Font { get => G<Font>() ?? (Parent as VisualElement)?.Font ?? Host?.Font ?? Control.DefaultFont; set => S(value); }
        public virtual Color ForeColor
        {
            get { var c = G(Color.Empty); return !c.IsEmpty ? c : (Parent as VisualElement)?.ForeColor ?? Host?.ForeColor ?? SystemColors.ControlText; }
            set => S(value);
        }
        public virtual Color BackColor { get => G(Color.Empty); set => S(value); }
        internal override void PaintSelf(Graphics g)
        {
            if (Shown(BackColor)) using (var b = new SolidBrush(BackColor)) g.FillRectangle(b, Bounds);
        }
    }

    public class RadItem : VisualElement
    {
        public virtual string Text { get => G(""); set => S(value ?? ""); }
        public virtual string Name { get => G(""); set => S(value); }
        internal override Size MeasureContent() =>
            string.IsNullOrEmpty(Text) ? new Size(8, 8) : TextRenderer.MeasureText(Text, Font) + new Size(10, 6);
        internal override void PaintOverlay(Graphics g) => DrawText(g, Text, Font, ForeColor, Bounds, false);
        internal static void DrawText(Graphics g, string text, Font font, Color color, Rectangle r, bool vertical)
        {
            if (string.IsNullOrEmpty(text) || !Shown(color)) return;
            using (var f = new StringFormat(StringFormatFlags.NoWrap) { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
            using (var b = new SolidBrush(color))
            {
                if (!vertical) { g.DrawString(text, font, b, r, f); return; }
                var state = g.Save();
                g.TranslateTransform(r.X + r.Width / 2f, r.Y + r.Height / 2f);
                g.RotateTransform(90);
                g.DrawString(text, font, b, new RectangleF(-r.Height / 2f, -r.Width / 2f, r.Height, r.Width), f);
                g.Restore(state);
            }
        }
    }

    public class UIItemBase : RadItem { }

    /// <summary>A plain Control that can host an element tree and routes the mouse to its elements.</summary>
    public class RadControl : Control
    {
        readonly List<object> services = new List<object>();
        RadElement root;
        HashSet<RadElement> hovered = new HashSet<RadElement>();

        public RadControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
        }
        public virtual string ThemeName { get; set; }
        public virtual string ThemeClassName { get; set; }
        public virtual bool EnableTheming { get; set; } = true;
        public virtual T GetService<T>() where T : class => services.OfType<T>().FirstOrDefault();
        internal void AddService(object service) => services.Add(service);

        internal RadElement RootElement
        {
            get => root;
            set { root = value; root.host = this; Invalidate(); }
        }
        internal virtual void ArrangeElements() => root.Arrange(ClientRectangle);

        protected override void OnPaint(PaintEventArgs e)
        {
            if (root != null)
            {
                ArrangeElements();
                root.Paint(e.Graphics);
            }
            base.OnPaint(e);
        }

        internal IEnumerable<RadElement> HitElements(Point p) =>
            root == null ? Enumerable.Empty<RadElement>() : new[] { root }.Concat(root.Descendants()).Where(x => x.HitTest(p) && Shown(x));
        static bool Shown(RadElement e)
        {
            for (; e != null; e = e.Parent) if (e.Visibility != ElementVisibility.Visible) return false;
            return true;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            var now = new HashSet<RadElement>(HitElements(e.Location));
            foreach (var x in hovered.Where(x => !now.Contains(x)).ToList()) x.RaiseMouse(false);
            foreach (var x in now.Where(x => !hovered.Contains(x)).ToList()) x.RaiseMouse(true);
            hovered = now;
            base.OnMouseMove(e);
        }
        protected override void OnMouseLeave(EventArgs e)
        {
            foreach (var x in hovered) x.RaiseMouse(false);
            hovered.Clear();
            base.OnMouseLeave(e);
        }
        /// <summary>A left click goes to the deepest element under the pointer and bubbles to its parents.</summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Button != MouseButtons.Left) return;
            var deepest = HitElements(e.Location).LastOrDefault();
            for (var x = deepest; x != null; x = x.Parent) x.RaiseClick();
        }
    }
}

namespace Telerik.WinControls.Primitives
{
    public class BasePrimitive : VisualElement { }

    public class FillPrimitive : BasePrimitive
    {
        public virtual Color BackColor2 { get => G(Color.Empty); set => S(value); }
        public virtual Color BackColor3 { get => G(Color.Empty); set => S(value); }
        public virtual Color BackColor4 { get => G(Color.Empty); set => S(value); }
        public virtual GradientStyles GradientStyle { get => G(GradientStyles.Solid); set => S(value); }
        public virtual float GradientAngle { get => G(90f); set => S(value); }
        public virtual int NumberOfColors { get => G(2); set => S(value); }
        public virtual float GradientPercentage { get => G(0.5f); set => S(value); }
        public virtual float GradientPercentage2 { get => G(0.666f); set => S(value); }

        internal override void PaintSelf(Graphics g)
        {
            var r = Bounds;
            int n = Math.Max(1, Math.Min(4, NumberOfColors));
            if (GradientStyle == GradientStyles.Solid || n == 1) { base.PaintSelf(g); return; }
            var colors = new[] { BackColor, BackColor2, BackColor3, BackColor4 }.Take(n).Select(c => c.IsEmpty ? Color.Transparent : c).ToArray();
            using (var b = new LinearGradientBrush(new Rectangle(r.X, r.Y, r.Width + 1, r.Height + 1), colors[0], colors[n - 1], GradientAngle))
            {
                if (n > 2)
                {
                    var pos = n == 3 ? new[] { 0f, GradientPercentage, 1f } : new[] { 0f, GradientPercentage, GradientPercentage2, 1f };
                    b.InterpolationColors = new ColorBlend { Colors = colors, Positions = pos };
                }
                g.FillRectangle(b, r);
            }
        }
    }

    public class TextPrimitive : BasePrimitive
    {
        public virtual string Text { get => G(""); set => S(value ?? ""); }
        internal bool Vertical;
        internal override Size MeasureContent()
        {
            var s = TextRenderer.MeasureText(Text, Font);
            return Vertical ? new Size(s.Height, s.Width) : s;
        }
        internal override void PaintOverlay(Graphics g) => RadItem.DrawText(g, Text, Font, ForeColor, Bounds, Vertical);
    }

    /// <summary>A one-pixel frame in ForeColor.</summary>
    public class BorderPrimitive : BasePrimitive
    {
        internal override void PaintSelf(Graphics g)
        {
            var c = G(Color.Empty, "ForeColor");
            if (!Shown(c)) return;
            using (var p = new Pen(c)) g.DrawRectangle(p, Bounds.X, Bounds.Y, Bounds.Width - 1, Bounds.Height - 1);
        }
    }
}

namespace Telerik.WinControls.Layouts
{
    public class LayoutPanel : RadElement { }

    /// <summary>All children but the last are docked to the right at their own width; the last fills.</summary>
    public class DockLayoutPanel : LayoutPanel
    {
        internal override void ArrangeChildren(Rectangle r)
        {
            for (int i = 0; i < Children.Count; i++)
            {
                var c = Children[i];
                if (i == Children.Count - 1) { c.Arrange(Deflate(r, c.Margin)); break; }
                int w = c.Visibility == ElementVisibility.Collapsed ? 0 : c.Measure().Width + c.Margin.Horizontal;
                c.Arrange(Deflate(new Rectangle(r.Right - w, r.Y, w, r.Height), c.Margin));
                r.Width -= w;
            }
        }
    }

    /// <summary>Children side by side, each at its own width.</summary>
    public class StackLayoutPanel : LayoutPanel
    {
        internal override Size MeasureContent()
        {
            int w = 0, h = 0;
            foreach (var c in Children)
            {
                var d = c.Measure();
                w += d.Width + c.Margin.Horizontal;
                h = Math.Max(h, d.Height + c.Margin.Vertical);
            }
            return new Size(w, h);
        }
        internal override Size Measure() => Visibility == ElementVisibility.Collapsed ? Size.Empty : MeasureContent();
        internal override void ArrangeChildren(Rectangle r)
        {
            int x = r.X;
            foreach (var c in Children)
            {
                var d = c.Measure();
                var cell = Deflate(new Rectangle(x, r.Y, d.Width + c.Margin.Horizontal, r.Height), c.Margin);
                int h = c.StretchVertically ? cell.Height : Math.Min(d.Height, cell.Height);
                c.Arrange(new Rectangle(cell.X, cell.Y + (cell.Height - h) / 2, cell.Width, h));
                x += d.Width + c.Margin.Horizontal;
            }
        }
    }
}

namespace Telerik.WinControls.Localization
{
    /// <summary>One provider per T for the process; by default T's own.</summary>
    public class LocalizationProvider<T> where T : LocalizationProvider<T>, new()
    {
        static T current;
        public static T CurrentProvider { get => current ?? (current = new T()); set => current = value; }
        public virtual string GetLocalizedString(string id) => id;
    }
}
