using System.ComponentModel;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTContextMenuRenderer : ToolStripProfessionalRenderer
    {
        private IContextMenuStyle m_style;

        public PTContextMenuRenderer(IContextMenuStyle style) : base(style.contextMenuColorTable)
        {
            m_style = style;
        }

        protected override void OnRenderItemText(ToolStripItemTextRenderEventArgs e)
        {
            var foreColor = m_style.itemFont.foreColor.ToColor();

            if (e.Item.Selected)
            {
                foreColor = m_style.itemSelectedForeColor.ToColor();
            }

            e.TextFont = m_style.itemFont.ToFont();
            e.TextColor = foreColor;

            base.OnRenderItemText(e);
        }
    }

    public abstract class PTContextMenuStripBase : ContextMenuStrip
    {
        protected PTContextMenuStripBase(IContainer container)
            : base(container)
        {
        }

        protected PTContextMenuStripBase()
        {
        }

        protected abstract IContextMenuStyle ContextMenuStyle { get; }

        protected override void OnOpening(CancelEventArgs e)
        {
            base.OnOpening(e);

            if (!e.Cancel)
            {
                UpdateStyle();
            }
        }

        public void UpdateStyle()
        {
            Renderer = new PTContextMenuRenderer(ContextMenuStyle);
        }
    }
}
