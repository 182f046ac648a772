using System.Windows.Forms;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraGrid.Scrolling;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTHCrkScrollBar : HCrkScrollBar
    {
        IScrollBarStyle m_style;

        public PTHCrkScrollBar(ScrollInfo scrollInfo, IScrollBarStyle style)
            : base(scrollInfo)
        {
            m_style = style;
        }

        internal void UpdatePainterStyle(IScrollBarStyle style)
        {
            if (Painter is PTScrollBarPainter)
            {
                ((PTScrollBarPainter)Painter).Style = style;
                Invalidate();
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if ((State & (ScrollBarState.LeftButtonDown | ScrollBarState.RightButtonDown)) != 0)
            {
                Invalidate();
            }
        }

        protected override ScrollBarPainterBase CreateScrollBarPainter()
        {
            return new PTScrollBarPainter(m_style);
        }
    }
}
