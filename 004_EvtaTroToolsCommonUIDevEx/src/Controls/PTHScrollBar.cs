using EvtaTro.Tools.Common.Services.Style.Data;
using System.Windows.Forms;
using DevExpress.XtraEditors.ViewInfo;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    class PTHScrollBar : DevExpress.XtraEditors.HScrollBar
    {
        IScrollBarStyle m_style;

        public PTHScrollBar(IScrollBarStyle style)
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
