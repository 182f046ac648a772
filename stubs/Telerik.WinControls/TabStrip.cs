// Stand-in for Telerik UI for WinForms (no registry serves it): light elements, buttons, menu items
// and the tab strip, drawn on plain WinForms. Own code, written from the project's callers.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI
{
    /// <summary>An item that paints its own back colour, borders and text.</summary>
    public class LightVisualElement : UIItemBase
    {
        public virtual Color BorderColor { get => G(Color.Empty); set => S(value); }
        public virtual Color BorderBottomColor { get => G(Color.Empty); set => S(value); }
        public virtual GradientStyles GradientStyle { get => G(GradientStyles.Solid); set => S(value); }
        public virtual GradientStyles BorderGradientStyle { get => G(GradientStyles.Solid); set => S(value); }
        public virtual BorderBoxStyle BorderBoxStyle { get => G(BorderBoxStyle.SingleBorder); set => S(value); }
        public virtual float BorderLeftWidth { get => G(1f); set => S(value); }
        public virtual float BorderTopWidth { get => G(1f); set => S(value); }
        public virtual float BorderRightWidth { get => G(1f); set => S(value); }
        public virtual float BorderBottomWidth { get => G(1f); set => S(value); }

        internal override void PaintSelf(Graphics g)
        {
            base.PaintSelf(g);
            var r = Bounds;
            if (BorderBoxStyle == BorderBoxStyle.FourBorders)
            {
                var c = BorderColor;
                Side(g, c, r.X, r.Y, BorderLeftWidth, r.Height);
                Side(g, c, r.X, r.Y, r.Width, BorderTopWidth);
                Side(g, c, r.Right - BorderRightWidth, r.Y, BorderRightWidth, r.Height);
                Side(g, BorderBottomColor.IsEmpty ? c : BorderBottomColor, r.X, r.Bottom - BorderBottomWidth, r.Width, BorderBottomWidth);
            }
            else if (Shown(BorderColor))
                using (var p = new Pen(BorderColor)) g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1);
        }
        static void Side(Graphics g, Color c, float x, float y, float w, float h)
        {
            if (w > 0 && h > 0 && Shown(c)) using (var b = new SolidBrush(c)) g.FillRectangle(b, x, y, w, h);
        }
    }

    public class RadButtonItem : RadItem { }

    /// <summary>A button made of a fill, a border and its text.</summary>
    public class RadButtonElement : RadButtonItem
    {
        public RadButtonElement()
        {
            ButtonFillElement = new FillPrimitive { BackColor = SystemColors.ControlLight, BackColor2 = SystemColors.Control, GradientStyle = GradientStyles.Linear };
            BorderElement = new BorderPrimitive { ForeColor = SystemColors.ControlDark };
            Children.Add(ButtonFillElement);
            Children.Add(BorderElement);
        }
        public virtual FillPrimitive ButtonFillElement { get; }
        public virtual BorderPrimitive BorderElement { get; }
    }

    public class RadArrowButtonElement : RadButtonElement
    {
        internal override Size MeasureContent() => new Size(17, 10);
        internal override void PaintOverlay(Graphics g)
        {
            int cx = Bounds.X + Bounds.Width / 2, cy = Bounds.Y + Bounds.Height / 2;
            using (var b = new SolidBrush(ForeColor))
                g.FillPolygon(b, new[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 2) });
        }
    }

    public class RadLabelElement : RadItem { }
    public class RadTextBoxElement : RadItem { }

    public class RadMenuItemBase : RadButtonItem { }

    /// <summary>A context menu entry; its background is the fill of class "RadMenuItemFillPrimitive".</summary>
    public class RadMenuItem : RadMenuItemBase
    {
        public RadMenuItem() { Children.Add(new FillPrimitive { Class = "RadMenuItemFillPrimitive" }); }
        internal RadMenuItem(string name, string text, EventHandler click) : this()
        {
            Name = name;
            Text = text;
            Click += click;
        }
    }

    /// <summary>One tab header: a fill of class "TabFill", a border and a text primitive.</summary>
    public class TabStripItem : RadItem
    {
        readonly FillPrimitive fill = new FillPrimitive
        {
            Class = "TabFill", GradientStyle = GradientStyles.Linear,
            BackColor = SystemColors.ControlLightLight, BackColor2 = SystemColors.Control
        };
        readonly BorderPrimitive border = new BorderPrimitive { ForeColor = SystemColors.ControlDark };
        internal bool IsSelected;

        public TabStripItem()
        {
            Children.Add(fill);
            Children.Add(border);
            Children.Add(TextPrimitive = new TextPrimitive());
        }
        public virtual TextPrimitive TextPrimitive { get; }
        public override string Text { get => TextPrimitive.Text; set => TextPrimitive.Text = value; }
        internal override Size MeasureContent() => TextPrimitive.Measure() + (TextPrimitive.Vertical ? new Size(6, 16) : new Size(16, 6));
        internal override void PaintOverlay(Graphics g)
        {
            if (!IsSelected) return;
            var r = Bounds;
            using (var b = new SolidBrush(SystemColors.Highlight))
                g.FillRectangle(b, TextPrimitive.Vertical ? new Rectangle(r.X, r.Y, 2, r.Height) : new Rectangle(r.X, r.Y, r.Width, 2));
        }
    }

    /// <summary>A tab of RadTabStrip; its content panel is shown while the tab is selected.</summary>
    public class TabItem : TabStripItem
    {
        public TabItem() { }
        public TabItem(string text) { Text = text; }
        public Panel ContentPanel { get; } = new Panel();
    }

    /// <summary>Tab header row: the head fill behind the tab items, laid out in a row or a column.</summary>
    public class RadTabStripElement : RadItem
    {
        internal bool Vertical;
        public RadTabStripElement() { Children.Add(TabStripHeadFill = new FillPrimitive { BackColor = SystemColors.Control }); }
        public virtual FillPrimitive TabStripHeadFill { get; }
        internal override void ArrangeChildren(Rectangle r)
        {
            TabStripHeadFill.Arrange(r);
            int at = Vertical ? r.Y + 2 : r.X + 2;
            foreach (var item in Children.OfType<TabStripItem>())
            {
                item.TextPrimitive.Vertical = Vertical;
                var d = item.Measure();
                int inset = item.IsSelected ? 0 : 2;
                item.Arrange(Vertical ? new Rectangle(r.X + inset, at, r.Width - inset, d.Height) : new Rectangle(at, r.Y + inset, d.Width, r.Height - inset));
                at += (Vertical ? d.Height : d.Width) + 1;
            }
        }
        internal override void PaintOverlay(Graphics g) { }
    }

    public class TabPanel : Panel
    {
        public TabPanel() { TabStripItem = new TabStripItem { Tag = this }; }
        public virtual TabStripItem TabStripItem { get; }
        protected override void OnTextChanged(EventArgs e)
        {
            TabStripItem.Text = Text;
            base.OnTextChanged(e);
        }
    }

    public class TabEventArgs : EventArgs
    {
        public TabEventArgs(TabItem tabItem) { TabItem = tabItem; }
        public TabItem TabItem { get; }
    }
    public delegate void TabEventHandler(object sender, TabEventArgs args);

    public class RadItemOwnerCollection : Collection<RadItem>
    {
        readonly RadTabStrip owner;
        internal RadItemOwnerCollection(RadTabStrip owner) { this.owner = owner; }
        protected override void InsertItem(int index, RadItem item)
        {
            base.InsertItem(index, item);
            owner.Added((TabItem)item, index);
        }
        protected override void RemoveItem(int index)
        {
            var item = (TabItem)this[index];
            base.RemoveItem(index);
            owner.Removed(item, index);
        }
        protected override void ClearItems()
        {
            while (Count > 0) RemoveItem(Count - 1);
        }
    }

    /// <summary>Tabs in a header row above the selected tab's content panel.</summary>
    public class RadTabStrip : RadControl
    {
        RadItem selected;
        bool loaded;

        public RadTabStrip()
        {
            RootElement = TabStripElement = new RadTabStripElement();
            Items = new RadItemOwnerCollection(this);
        }
        public virtual RadTabStripElement TabStripElement { get; }
        public RadItemOwnerCollection Items { get; }
        public event TabEventHandler TabSelected;

        public virtual RadItem SelectedTab
        {
            get => selected;
            set
            {
                if (value == selected || value != null && !Items.Contains(value)) return;
                if (selected is TabItem old) old.IsSelected = false;
                selected = value;
                if (value is TabItem tab) tab.IsSelected = true;
                PerformLayout();
                Invalidate();
                if (value is TabItem t) OnTabSelected(new TabEventArgs(t));
            }
        }

        protected virtual void OnTabSelected(TabEventArgs args) => TabSelected?.Invoke(this, args);
        protected virtual void OnLoad(Size desiredSize) { }
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (!loaded) { loaded = true; OnLoad(Size); }
        }

        internal int HeaderHeight => Font.Height + 10;
        internal override void ArrangeElements() => TabStripElement.Arrange(new Rectangle(0, 0, Width, HeaderHeight));
        protected override void OnLayout(LayoutEventArgs e)
        {
            foreach (TabItem t in Items)
            {
                t.ContentPanel.Bounds = new Rectangle(0, HeaderHeight, Width, Math.Max(0, Height - HeaderHeight));
                t.ContentPanel.Visible = t == selected;
            }
            base.OnLayout(e);
        }

        internal void Added(TabItem tab, int index)
        {
            TabStripElement.Children.Insert(index + 1, tab);
            tab.Click += Tab_Click;
            Controls.Add(tab.ContentPanel);
            if (selected == null) SelectedTab = tab;
            PerformLayout();
        }
        internal void Removed(TabItem tab, int index)
        {
            TabStripElement.Children.Remove(tab);
            tab.Click -= Tab_Click;
            tab.IsSelected = false;
            Controls.Remove(tab.ContentPanel);
            if (tab == selected)
            {
                selected = null;
                SelectedTab = Items.Count == 0 ? null : Items[Math.Min(index, Items.Count - 1)];
            }
        }
        void Tab_Click(object sender, EventArgs e) => SelectedTab = (RadItem)sender;
    }
}
