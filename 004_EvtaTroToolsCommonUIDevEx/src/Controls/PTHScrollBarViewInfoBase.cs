using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public abstract class PTHScrollBarViewInfoBase : HScrollBarViewInfoWithHandler
    {
        protected PTHScrollBarViewInfoBase(XtraScrollableControl owner) : base(owner)
        {
        }

        protected abstract IScrollBarStyle ScrollBarStyle
        {
            get;
        }

        public override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if ((State & (ScrollBarState.LeftButtonDown | ScrollBarState.RightButtonDown)) != 0)
                Invalidate();
        }

        protected override ScrollBarPainterBase CreateScrollBarPainter()
        {
            return new PTScrollBarPainter(ScrollBarStyle);
        }
    }
}
