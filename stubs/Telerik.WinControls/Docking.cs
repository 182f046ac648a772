// Stand-in for Telerik UI for WinForms docking (no registry serves the suite), on plain WinForms:
// tool strips docked to the sides of a split container with splitters between them, a document strip
// in the middle, floating forms, auto-hide bars with sliding popups, and the dock context menu. Own
// code, written from the project's callers; dragging windows around is not offered (the context menu
// and DockState move them).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Localization;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI.Docking
{
    public enum DockState { Docked, TabbedDocument, Hidden, AutoHide, Floating }
    public enum DockPosition { Left, Top, Right, Bottom, Fill }

    public class DockWindowEventArgs : EventArgs
    {
        public DockWindowEventArgs(DockWindow window) { DockWindow = window; }
        public DockWindow DockWindow { get; }
    }
    public class DockWindowCancelEventArgs : CancelEventArgs
    {
        public DockWindowCancelEventArgs(DockWindow window) { DockWindow = window; }
        public DockWindow DockWindow { get; }
    }
    public class AutoHideWindowDisplayingEventArgs : DockWindowCancelEventArgs
    {
        public AutoHideWindowDisplayingEventArgs(DockWindow window) : base(window) { }
    }

    public class DockWindowBase : TabPanel { }

    /// <summary>A window the dock moves between side strips, documents, floating forms and auto-hide.</summary>
    public class DockWindow : DockWindowBase
    {
        internal DockState state { get; set; } = DockState.Hidden;
        internal DockPosition position = DockPosition.Left;
        internal Size sideSize { get; set; }
        internal bool closing;

        public DockWindow() { AutoHideTab = new TabStripItem { Tag = this }; }
        public virtual DockState DockState
        {
            get => state;
            set { if (DockManager != null) DockManager.SetState(this, value); else state = value; }
        }
        public virtual TabStripItem AutoHideTab { get; }
        public virtual DockTabStrip TabStrip => Parent as DockTabStrip;
        public virtual DockTabStrip DockTabStrip => TabStrip;
        public virtual FloatingWindow FloatingParent => TabStrip?.Parent as FloatingWindow;
        public virtual RadDock DockManager { get; internal set; }

        /// <summary>Closes the hosted forms, then the window; a form that cancels its close keeps it open.</summary>
        public virtual void Close()
        {
            if (DockManager != null) DockManager.CloseWindow(this); else Dispose();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            AutoHideTab.Text = Text;
            base.OnTextChanged(e);
            TabStrip?.ShowCaption();
        }
        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            if (DockManager != null) DockManager.ActiveWindow = this;
        }
        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            if (Controls.Count == 0 && !closing && DockManager != null && e.Control is Form) Close();
        }
    }

    public class ToolWindow : DockWindow { }

    /// <summary>Made by RadDock.DockControl around a control; a form loses its own frame.</summary>
    public class HostWindow : DockWindow
    {
        internal HostWindow(Control content)
        {
            Text = content.Text;
            if (content is Form f)
            {
                f.TopLevel = false;
                f.FormBorderStyle = FormBorderStyle.None;
            }
            content.Dock = DockStyle.Fill;
            Controls.Add(content);
            content.Visible = true;
        }
    }

    public class TabPanelCollection : List<TabPanel> { }

    public class SplitPanel : RadControl { }
    public class RadSplitContainer : SplitPanel { }

    /// <summary>Windows as tabs: the selected one fills the content area.</summary>
    public class DockTabStrip : SplitPanel
    {
        internal readonly RadElement Root = new RadElement();
        internal RadDock Manager;
        internal DockPosition Position;
        internal Splitter Splitter;
        internal Size SideSize;
        TabPanel selected;

        public DockTabStrip()
        {
            Root.Children.Add(TabStripElement = new RadTabStripElement());
            RootElement = Root;
        }
        public virtual RadTabStripElement TabStripElement { get; }
        public virtual TabPanelCollection TabPanels { get; } = new TabPanelCollection();
        public virtual TabPanel SelectedTab
        {
            get => selected;
            set
            {
                if (value == selected || !TabPanels.Contains(value)) return;
                if (selected != null) selected.TabStripItem.IsSelected = false;
                selected = value;
                value.TabStripItem.IsSelected = true;
                ShowCaption();
                PerformLayout();
            }
        }

        internal virtual bool TabsOnTop => false;
        internal virtual int CaptionHeight => 0;
        bool ShowTabs => TabsOnTop || TabPanels.Count > 1;
        int TabsHeight => ShowTabs ? Font.Height + 8 : 0;
        internal Rectangle CaptionRect => new Rectangle(0, 0, Width, CaptionHeight);
        Rectangle TabsRect => new Rectangle(0, TabsOnTop ? CaptionHeight : Height - TabsHeight, Width, TabsHeight);
        Rectangle ContentRect => new Rectangle(0, CaptionHeight + (TabsOnTop ? TabsHeight : 0), Width, Math.Max(0, Height - CaptionHeight - TabsHeight));

        internal override void ArrangeElements()
        {
            Root.Arrange(ClientRectangle);
            TabStripElement.Arrange(TabsRect);
            ArrangeCaption(CaptionRect);
        }
        internal virtual void ArrangeCaption(Rectangle r) { }
        internal virtual void ShowCaption() { if (selected != null) Text = selected.Text; }

        protected override void OnLayout(LayoutEventArgs e)
        {
            var r = ContentRect;
            foreach (var p in TabPanels)
            {
                p.Bounds = r;
                p.Visible = p == selected && r.Width > 0 && r.Height > 0; // Mono overflows showing a form at no size
            }
            base.OnLayout(e);
            Invalidate();
        }

        internal void Add(DockWindow w)
        {
            TabPanels.Add(w);
            TabStripElement.Children.Add(w.TabStripItem);
            TabStripElement.Visibility = ShowTabs ? ElementVisibility.Visible : ElementVisibility.Collapsed;
            w.TabStripItem.Click += Tab_Click;
            Controls.Add(w);
            SelectedTab = w;
        }
        internal void Remove(DockWindow w)
        {
            int i = TabPanels.IndexOf(w);
            TabPanels.Remove(w);
            TabStripElement.Children.Remove(w.TabStripItem);
            TabStripElement.Visibility = ShowTabs ? ElementVisibility.Visible : ElementVisibility.Collapsed;
            w.TabStripItem.Click -= Tab_Click;
            w.TabStripItem.IsSelected = false;
            Controls.Remove(w);
            if (w == selected)
            {
                selected = null;
                if (TabPanels.Count > 0) SelectedTab = TabPanels[Math.Min(i, TabPanels.Count - 1)];
            }
            PerformLayout();
        }
        void Tab_Click(object sender, EventArgs e)
        {
            var w = (DockWindow)((RadElement)sender).Tag;
            SelectedTab = w;
            if (Manager != null) Manager.ActiveWindow = w;
        }

        /// <summary>Left click on the caption activates the window; right click opens the dock menu.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            var w = (HitElements(e.Location).OfType<TabStripItem>().FirstOrDefault()?.Tag ?? selected) as DockWindow;
            if (w == null || Manager == null) return;
            Manager.ActiveWindow = w;
            if (e.Button == MouseButtons.Right) Manager.GetService<ContextMenuService>().Show(w, this, e.Location);
        }
    }

    /// <summary>A strip with a caption (fill, text and a close button) above its windows.</summary>
    public class ToolTabStrip : DockTabStrip
    {
        readonly FillPrimitive captionFill = new FillPrimitive
        {
            BackColor = SystemColors.ActiveCaption, BackColor2 = SystemColors.GradientActiveCaption,
            GradientStyle = GradientStyles.Linear, GradientAngle = 0
        };
        readonly TextPrimitive captionText = new TextPrimitive { ForeColor = SystemColors.ActiveCaptionText };
        readonly RadButtonElement closeButton = new RadButtonElement { Text = "x" };

        public ToolTabStrip()
        {
            Root.Children.Add(captionFill);
            Root.Children.Add(captionText);
            Root.Children.Add(closeButton);
            closeButton.Click += (s, e) => (SelectedTab as DockWindow)?.Close();
        }
        internal FillPrimitive CaptionFill => captionFill;
        internal TextPrimitive CaptionText => captionText;
        internal override int CaptionHeight => Font.Height + 8;
        internal override void ArrangeCaption(Rectangle r)
        {
            int b = r.Height - 6;
            captionFill.Arrange(r);
            captionText.Arrange(new Rectangle(r.X + 4, r.Y, Math.Max(0, r.Width - b - 10), r.Height));
            closeButton.Arrange(new Rectangle(r.Right - b - 3, r.Y + 3, b, b));
        }
        protected override void OnTextChanged(EventArgs e)
        {
            captionText.Text = Text;
            base.OnTextChanged(e);
        }
    }

    public class DocumentTabStrip : DockTabStrip
    {
        internal override bool TabsOnTop => true;
    }

    /// <summary>Tabs of auto-hidden windows along one side of the dock.</summary>
    class AutoHideStrip : RadControl
    {
        internal readonly RadTabStripElement Header = new RadTabStripElement();
        internal AutoHideStrip(DockPosition side)
        {
            Header.Vertical = side == DockPosition.Left || side == DockPosition.Right;
            RootElement = Header;
            Dock = RadDock.ToDockStyle(side);
            Size = new Size(Font.Height + 10, Font.Height + 10);
        }
    }

    /// <summary>A floating form holding one tool strip; its title bar elements are that strip's caption.</summary>
    public class FloatingWindow : Form
    {
        internal readonly ToolTabStrip Strip = new ToolTabStrip { Dock = DockStyle.Fill };
        internal bool closing;
        readonly RadDock dock;

        internal FloatingWindow(RadDock dock)
        {
            this.dock = dock;
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Strip.Manager = dock;
            Controls.Add(Strip);
            FormElement = new RadFormElement(new RadFormTitleBarElement(Strip.CaptionFill, Strip.CaptionText));
        }
        public virtual RadFormElement FormElement { get; }
        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);
            if (Strip.SelectedTab is DockWindow w) dock.ActiveWindow = w;
        }
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            if (e.Cancel || closing) return;
            closing = true;
            foreach (var w in Strip.TabPanels.OfType<DockWindow>().ToList()) w.Close();
            if (Strip.TabPanels.Count > 0) e.Cancel = !(closing = false);
        }
    }

    public class RadFormElement : RadItem
    {
        internal RadFormElement(RadFormTitleBarElement titleBar) { TitleBar = titleBar; }
        public virtual RadFormTitleBarElement TitleBar { get; }
    }
    public class RadFormTitleBarElement : RadItem
    {
        internal RadFormTitleBarElement(FillPrimitive fill, TextPrimitive title) { FillPrimitive = fill; TitlePrimitive = title; }
        public virtual FillPrimitive FillPrimitive { get; }
        public virtual TextPrimitive TitlePrimitive { get; }
    }

    public class ContextMenuDisplayingEventArgs : CancelEventArgs
    {
        public ContextMenuDisplayingEventArgs(List<RadMenuItemBase> items) { MenuItems = items; }
        public List<RadMenuItemBase> MenuItems { get; }
    }
    public delegate void ContextMenuDisplayingEventHandler(object sender, ContextMenuDisplayingEventArgs e);

    /// <summary>Builds the window menu, lets handlers change it, then shows it as a ContextMenuStrip.</summary>
    public class ContextMenuService
    {
        readonly ContextMenuStrip menu = new ContextMenuStrip();
        internal ContextMenuService(RadDock dock) { DockManager = dock; }
        public RadDock DockManager { get; }
        public event ContextMenuDisplayingEventHandler ContextMenuDisplaying;

        internal void Show(DockWindow w, Control at, Point p)
        {
            var text = LocalizationProvider<RadDockLocalizationProvider>.CurrentProvider;
            RadMenuItemBase Item(DockState s, string id) => new RadMenuItem(s.ToString(), text.GetLocalizedString(id), (o, e) => w.DockState = s);
            var items = new List<RadMenuItemBase>
            {
                Item(DockState.Floating, "ContextMenuFloating"), Item(DockState.Docked, "ContextMenuDockable"),
                Item(DockState.TabbedDocument, "ContextMenuTabbedDocument"), Item(DockState.AutoHide, "ContextMenuAutoHide"),
                Item(DockState.Hidden, "ContextMenuHide"),
                new RadMenuItem("Close", text.GetLocalizedString("ContextMenuClose"), (o, e) => w.Close())
            };
            var args = new ContextMenuDisplayingEventArgs(items);
            ContextMenuDisplaying?.Invoke(this, args);
            if (args.Cancel) return;
            menu.Items.Clear();
            foreach (var item in args.MenuItems.Where(i => i.Visibility == ElementVisibility.Visible))
            {
                var mi = new ToolStripMenuItem(item.Text) { Font = item.Font, ForeColor = item.ForeColor, Enabled = item.Name != w.state.ToString() };
                var fill = item.GetChildrenByType(typeof(FillPrimitive)).OfType<FillPrimitive>().FirstOrDefault();
                if (fill != null && !fill.BackColor.IsEmpty) mi.BackColor = fill.BackColor;
                var clicked = item;
                mi.Click += (o, e) => clicked.RaiseClick();
                menu.Items.Add(mi);
            }
            menu.Show(at, p);
        }
    }

    /// <summary>English menu texts; a derived provider set as CurrentProvider replaces them.</summary>
    public class RadDockLocalizationProvider : LocalizationProvider<RadDockLocalizationProvider>
    {
        static readonly Dictionary<string, string> texts = new Dictionary<string, string>
        {
            ["ContextMenuFloating"] = "Floating", ["ContextMenuDockable"] = "Dockable",
            ["ContextMenuTabbedDocument"] = "Tabbed Document", ["ContextMenuAutoHide"] = "Auto Hide",
            ["ContextMenuHide"] = "Hide", ["ContextMenuClose"] = "Close",
        };
        public override string GetLocalizedString(string id) => texts.TryGetValue(id, out var s) ? s : base.GetLocalizedString(id);
    }

    public static class DockHelper
    {
        public static Rectangle CenterRect(Rectangle bounds, Size size) =>
            new Rectangle(bounds.X + (bounds.Width - size.Width) / 2, bounds.Y + (bounds.Height - size.Height) / 2, size.Width, size.Height);

        /// <summary>The dock windows among the controls under parent, in control order.</summary>
        public static List<DockWindow> GetDockWindows(Control parent, bool recursive, RadDock dockManager)
        {
            var found = new List<DockWindow>();
            foreach (Control c in parent.Controls)
            {
                if (c is DockWindow w) { if (dockManager == null || w.DockManager == dockManager) found.Add(w); }
                else if (recursive) found.AddRange(GetDockWindows(c, true, dockManager));
            }
            return found;
        }
    }

    /// <summary>
    /// The dock: auto-hide bars on its edges around a split container that holds the side strips, each
    /// with a splitter, and the document strip in the middle. With the document area hidden and empty,
    /// the innermost side strip fills the middle.
    /// </summary>
    public class RadDock : RadSplitContainer, IMessageFilter
    {
        readonly RadSplitContainer container = new RadSplitContainer { Dock = DockStyle.Fill };
        readonly DocumentTabStrip documents = new DocumentTabStrip { Dock = DockStyle.Fill };
        readonly List<DockWindow> windows = new List<DockWindow>();
        readonly Dictionary<DockPosition, AutoHideStrip> bars = new Dictionary<DockPosition, AutoHideStrip>();
        DockWindow active, shown;
        bool documentsVisible = true;

        public RadDock()
        {
            AddService(new ContextMenuService(this));
            documents.Manager = this;
            container.Controls.Add(documents);
            Controls.Add(container);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Application.AddMessageFilter(this);
        }
        protected override void OnHandleDestroyed(EventArgs e)
        {
            Application.RemoveMessageFilter(this);
            base.OnHandleDestroyed(e);
        }
        /// <summary>A mouse button pressed anywhere inside one of this dock's windows activates that window.</summary>
        bool IMessageFilter.PreFilterMessage(ref Message m)
        {
            if (m.Msg != 0x201 && m.Msg != 0x204) return false;
            for (var c = Control.FromHandle(m.HWnd); c != null; c = c.Parent)
                if (c is DockWindow w && w.DockManager == this) { ActiveWindow = w; break; }
            return false;
        }

        public virtual bool MainDocumentContainerVisible { get => documentsVisible; set { documentsVisible = value; Relayout(); } }

        /// <summary>Nothing is ignored: the last activated window stays active until another is, or it closes.</summary>
        public virtual DockWindow ActiveWindow
        {
            get => active;
            set
            {
                if (value == active || value == null) return;
                var e = new DockWindowCancelEventArgs(value);
                OnActiveWindowChanging(e);
                if (e.Cancel) return;
                if (shown != null && shown != value) HideAutoHide();
                active = value;
                if (value.TabStrip != null) value.TabStrip.SelectedTab = value;
                OnActiveWindowChanged(new DockWindowEventArgs(value));
            }
        }

        public virtual HostWindow DockControl(Control control, DockPosition position) => Place(new HostWindow(control), null, position);
        public virtual HostWindow DockControl(Control control, DockTabStrip target, DockPosition position) => Place(new HostWindow(control), target, position);

        public virtual void FloatWindow(DockWindow window, Rectangle bounds)
        {
            bool added = Register(window);
            var old = window.state;
            Detach(window);
            var form = new FloatingWindow(this) { Bounds = bounds, Text = window.Text };
            // The window's controls keep their handles: the form gets one before they move in, so a call another thread
            // marshals to it (Invoke on their top-level control) reaches the thread that made them.
            _ = form.Handle;
            form.Strip.Add(window);
            window.state = DockState.Floating;
            form.Show(FindForm());
            Relayout();
            if (added) OnDockWindowAdded(new DockWindowEventArgs(window));
            else if (old != DockState.Floating) OnDockStateChanged(new DockWindowEventArgs(window));
        }

        protected virtual void OnDockWindowAdded(DockWindowEventArgs e) { }
        protected virtual void OnDockWindowRemoved(DockWindowEventArgs e) { }
        protected virtual void OnDockWindowClosed(DockWindowEventArgs e) { }
        protected virtual void OnDockStateChanged(DockWindowEventArgs e) { }
        protected virtual void OnActiveWindowChanging(DockWindowCancelEventArgs e) { }
        protected virtual void OnActiveWindowChanged(DockWindowEventArgs e) { }
        protected virtual void OnAutoHideWindowDisplaying(AutoHideWindowDisplayingEventArgs e) { }
        protected virtual void OnAutoHideWindowHidden(DockWindowEventArgs e) { }

        internal static DockStyle ToDockStyle(DockPosition p) =>
            p == DockPosition.Left ? DockStyle.Left : p == DockPosition.Right ? DockStyle.Right :
            p == DockPosition.Top ? DockStyle.Top : p == DockPosition.Bottom ? DockStyle.Bottom : DockStyle.Fill;

        bool Register(DockWindow w)
        {
            if (windows.Contains(w)) return false;
            windows.Add(w);
            w.DockManager = this;
            w.AutoHideTab.Click += AutoHideTab_Click;
            return true;
        }

        T Place<T>(T w, DockTabStrip target, DockPosition position) where T : DockWindow
        {
            bool added = Register(w);
            Detach(w);
            if (position == DockPosition.Fill && (target == null || target == documents || target.IsDisposed)) AddToDocuments(w);
            else if (position == DockPosition.Fill) target.Add(w);
            else AddSideStrip(w, position);
            var strip = w.TabStrip;
            w.state = strip == documents ? DockState.TabbedDocument : strip.Parent is FloatingWindow ? DockState.Floating : DockState.Docked;
            if (w.state == DockState.Docked) w.position = strip.Position;
            Relayout();
            if (added) OnDockWindowAdded(new DockWindowEventArgs(w));
            return w;
        }

        void AddToDocuments(DockWindow w)
        {
            documents.Dock = DockStyle.Fill;
            container.PerformLayout();
            documents.Add(w);
        }

        void AddSideStrip(DockWindow w, DockPosition position)
        {
            var strip = new ToolTabStrip { Manager = this, Position = position, Dock = ToDockStyle(position) };
            var want = !w.sideSize.IsEmpty ? w.sideSize : w.Controls.Count > 0 ? w.Controls[0].Size : w.Size;
            bool across = position == DockPosition.Left || position == DockPosition.Right;
            int room = across ? container.Width / 2 : container.Height / 2;
            int size = across ? want.Width : want.Height + strip.CaptionHeight;
            size = Math.Max(40, room > 0 ? Math.Min(size, room) : size);
            strip.SideSize = across ? new Size(size, 0) : new Size(0, size);
            strip.Size = strip.SideSize;
            strip.Splitter = new Splitter { Dock = strip.Dock };
            container.Controls.Add(strip.Splitter);
            container.Controls.Add(strip);
            strip.Add(w);
        }

        /// <summary>Side strips keep their sides; the innermost fills the middle when no documents show.</summary>
        void Relayout()
        {
            bool docs = documentsVisible || documents.TabPanels.Count > 0;
            documents.Dock = docs ? DockStyle.Fill : DockStyle.None; // not hidden: Mono overflows re-showing hosted forms
            if (!docs) documents.Bounds = Rectangle.Empty;
            var strips = container.Controls.OfType<ToolTabStrip>().ToList();
            for (int i = 0; i < strips.Count; i++)
            {
                var s = strips[i];
                bool fill = !docs && i == 0;
                if (s.Dock != DockStyle.Fill) s.SideSize = s.Size;
                s.Dock = fill ? DockStyle.Fill : ToDockStyle(s.Position);
                if (!fill) s.Size = s.SideSize;
                s.Splitter.Visible = !fill;
            }
        }

        /// <summary>Takes the window out of wherever it is shown, dropping a strip or form it leaves empty.</summary>
        void Detach(DockWindow w)
        {
            if (shown == w) HideAutoHide();
            var strip = w.TabStrip;
            if (strip == null) return;
            if (w.state == DockState.Docked || w.state == DockState.Floating) w.sideSize = strip.Size;
            strip.Remove(w);
            foreach (var bar in bars.Values.Where(b => b.Header.Children.Contains(w.AutoHideTab)).ToList())
            {
                bar.Header.Children.Remove(w.AutoHideTab);
                if (bar.Header.Children.Count == 1) { bars.Remove(bars.First(p => p.Value == bar).Key); bar.Dispose(); }
            }
            if (strip.TabPanels.Count > 0 || strip == documents) return;
            if (strip.Parent is FloatingWindow form) { if (!form.closing) { form.closing = true; form.Close(); } }
            else { strip.Splitter?.Dispose(); strip.Dispose(); }
        }

        internal void SetState(DockWindow w, DockState state)
        {
            if (w.state == state) return;
            if (state == DockState.Floating)
            {
                var r = w.IsHandleCreated && w.Visible ? w.RectangleToScreen(w.ClientRectangle) : DockHelper.CenterRect(RectangleToScreen(ClientRectangle), w.Size);
                FloatWindow(w, r);
                return;
            }
            Detach(w);
            if (state == DockState.Docked) AddSideStrip(w, w.position == DockPosition.Fill ? DockPosition.Left : w.position);
            else if (state == DockState.TabbedDocument) AddToDocuments(w);
            else if (state == DockState.AutoHide) AutoHide(w);
            w.state = state;
            Relayout();
            OnDockStateChanged(new DockWindowEventArgs(w));
        }

        void AutoHide(DockWindow w)
        {
            var side = w.position == DockPosition.Fill ? DockPosition.Left : w.position;
            if (!bars.TryGetValue(side, out var bar))
            {
                bars[side] = bar = new AutoHideStrip(side);
                Controls.Add(bar);
            }
            bar.Header.Children.Add(w.AutoHideTab);
            var popup = new ToolTabStrip { Manager = this, Position = side, Visible = false };
            Controls.Add(popup);
            popup.Add(w);
            popup.Leave += (s, e) => { if (shown == w) HideAutoHide(); };
        }

        void AutoHideTab_Click(object sender, EventArgs e)
        {
            var w = (DockWindow)((RadElement)sender).Tag;
            if (w.state != DockState.AutoHide) return;
            if (shown == w) { HideAutoHide(); return; }
            HideAutoHide();
            var args = new AutoHideWindowDisplayingEventArgs(w);
            OnAutoHideWindowDisplaying(args);
            if (args.Cancel) return;
            var r = container.Bounds;
            var size = w.sideSize.IsEmpty ? new Size(r.Width / 3, r.Height / 3) : w.sideSize;
            int width = Math.Min(size.Width, r.Width * 2 / 3), height = Math.Min(size.Height, r.Height * 2 / 3);
            var popup = w.TabStrip;
            popup.Bounds =
                w.position == DockPosition.Right ? new Rectangle(r.Right - width, r.Y, width, r.Height) :
                w.position == DockPosition.Top ? new Rectangle(r.X, r.Y, r.Width, height) :
                w.position == DockPosition.Bottom ? new Rectangle(r.X, r.Bottom - height, r.Width, height) :
                new Rectangle(r.X, r.Y, width, r.Height);
            shown = w;
            popup.Visible = true;
            popup.BringToFront();
            ActiveWindow = w;
            w.Focus();
        }

        void HideAutoHide()
        {
            var w = shown;
            if (w == null) return;
            shown = null;
            if (w.TabStrip != null) w.TabStrip.Visible = false;
            OnAutoHideWindowHidden(new DockWindowEventArgs(w));
        }

        internal void CloseWindow(DockWindow w)
        {
            if (w.closing) return;
            w.closing = true;
            foreach (var f in w.Controls.OfType<Form>().ToList())
            {
                bool closed = false;
                FormClosedEventHandler done = (s, e) => closed = true;
                f.FormClosed += done;
                f.Close();
                f.FormClosed -= done;
                if (!closed && !f.IsDisposed) { w.closing = false; return; }
                w.Controls.Remove(f);
            }
            Detach(w);
            windows.Remove(w);
            if (active == w) active = null;
            w.AutoHideTab.Click -= AutoHideTab_Click;
            w.state = DockState.Hidden;
            Relayout();
            OnDockWindowClosed(new DockWindowEventArgs(w));
            OnDockWindowRemoved(new DockWindowEventArgs(w));
            w.DockManager = null;
            w.Dispose();
        }
    }
}
