/*
 * Scroll bar view info for scrollable controls that paints with PTScrollBarPainter. It uses the
 * style a subclass returns from ScrollBarStyle, read when the painter is created.
 */
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.ViewInfo;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public abstract class PTVScrollBarViewInfoBase : VScrollBarViewInfoWithHandler
    {
        protected PTVScrollBarViewInfoBase(XtraScrollableControl owner)
            : base(owner)
        {
        }

        protected abstract IScrollBarStyle ScrollBarStyle { get; }

        public override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Repaints right after the base handles the press whenever the masked State is not
            // Normal.
            if ((State & SpinButtonState.Default) != SpinButtonState.Normal)
                Invalidate();
        }

        protected override ScrollBarPainterBase CreateScrollBarPainter()
        {
            return new PTScrollBarPainter(ScrollBarStyle);
        }
    }
}
