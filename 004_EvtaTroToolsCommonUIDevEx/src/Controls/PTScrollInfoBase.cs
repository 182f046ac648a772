/*
 * Base for grid scroll info whose horizontal and vertical bars are the PT Crk scroll bar types.
 * Each bar gets the style a subclass supplies through ScrollBarStyle, read once each time a bar is
 * created.
 */
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraGrid.Scrolling;
using DevExpress.XtraGrid.Views.Base;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public abstract class PTScrollInfoBase : ScrollInfo
    {
        protected PTScrollInfoBase(BaseView view)
            : base(view)
        {
        }

        protected abstract IScrollBarStyle ScrollBarStyle { get; }

        protected override HCrkScrollBar CreateHScroll()
        {
            return new PTHCrkScrollBar(this, ScrollBarStyle);
        }

        protected override VCrkScrollBar CreateVScroll()
        {
            return new PTVCrkScrollBar(this, ScrollBarStyle);
        }
    }
}
