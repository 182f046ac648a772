/*
 * Editor vertical scroll bar, used by the look-up popup, painted by PTScrollBarPainter. The
 * constructor's style seeds the painter, UpdatePainterStyle swaps the style on the live painter,
 * and a mouse press can force an immediate repaint.
 */
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.ViewInfo;
using VScrollBar = DevExpress.XtraEditors.VScrollBar;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTVScrollBar : VScrollBar
    {
        /// <summary>
        /// Used only when the painter is created. UpdatePainterStyle leaves it unchanged, so a
        /// recreated painter reverts to this style.
        /// </summary>
        private readonly IScrollBarStyle m_style;

        public PTVScrollBar(IScrollBarStyle style)
        {
            m_style = style;
        }
        
        /// <summary>
        /// Обновляет стиль скроллбара, отрисовываемый в момент скроллирования.
        /// </summary>
        internal void UpdatePainterStyle(IScrollBarStyle style)
        {
            // A painter of any other type leaves the call without effect or repaint.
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
            // Invalidates after the base press handling whenever the masked State is not Normal,
            // so the press colors are drawn at once.
            if ((State & SpinButtonState.Default) != SpinButtonState.Normal)
                Invalidate();
        }

        protected override ScrollBarPainterBase CreateScrollBarPainter()
        {
            return new PTScrollBarPainter(m_style); 
        }
    }
}
