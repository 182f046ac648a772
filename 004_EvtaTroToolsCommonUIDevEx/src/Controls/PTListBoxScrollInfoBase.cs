using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public abstract class PTListBoxScrollInfoBase : ListBoxScrollInfo
    {
        protected PTListBoxScrollInfoBase(BaseListBoxControl container)
            : base(container)
        {
        }

        protected abstract IScrollBarStyle ScrollBarStyle
        {
            get;
        }

        protected override HScrollBar CreateHScroll()
        {
            return new PTHScrollBar(ScrollBarStyle);
        }

        protected override VScrollBar CreateVScroll()
        {
            return new PTVScrollBar(ScrollBarStyle);
        }

        internal void UpdatePainterStyle(IScrollBarStyle style)
        {
            if (HScroll is PTHScrollBar)
            {
                ((PTHScrollBar)HScroll).UpdatePainterStyle(style);
            }
            if (VScroll is PTVScrollBar)
            {
                ((PTVScrollBar)VScroll).UpdatePainterStyle(style);
            }
        }
    }
}
