/*
 * Grid vertical scroll bar painted by PTScrollBarPainter. The constructor's style seeds the
 * painter, UpdatePainterStyle swaps the style on the live painter, and a mouse press can force an
 * immediate repaint.
 */
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraGrid.Scrolling;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTVCrkScrollBar : VCrkScrollBar
    {
        /// <summary>
        /// Used only when the painter is created. UpdatePainterStyle does not change it, so a newly
        /// created painter would use this style again.
        /// </summary>
        private readonly IScrollBarStyle m_style;

        public PTVCrkScrollBar(ScrollInfo scrollInfo, IScrollBarStyle style) : base(scrollInfo)
        {
            m_style = style;
        }
        
        /// <summary>
        /// Обновляет стиль скроллбара, отрисовываемый в момент скроллирования.
        /// </summary>
        internal void UpdatePainterStyle(IScrollBarStyle style)
        {
            // If the painter is not a PTScrollBarPainter, the call does nothing, not even a
            // repaint.
            PTScrollBarPainter painter = base.Painter as PTScrollBarPainter;
            if(painter != null)
            {
                painter.Style = style;
                Invalidate();
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Repaints right after the base handles the press whenever the masked State is not
            // Normal, so the new state's colors show without waiting for another paint.
            if ((State & SpinButtonState.Default) != SpinButtonState.Normal)
                Invalidate();
        }

        protected override ScrollBarPainterBase CreateScrollBarPainter()
        {
            return new PTScrollBarPainter(m_style); 
        }
    }
}
