/*
 * Scroll info that styles grid scroll bars with the window section of a new CommonStyle after
 * Reset(). Every read builds a fresh style object instead of sharing one.
 */
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraGrid.Scrolling;
using DevExpress.XtraGrid.Views.Base;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTToolScrollInfo : PTScrollInfoBase
    {
        public PTToolScrollInfo(BaseView view) : base(view)
        {
        }

        protected override IScrollBarStyle ScrollBarStyle
        {
            get
            {
                var defaultStyle = new CommonStyle();
                defaultStyle.Reset();
                return defaultStyle.styles.window;
            }
        }
    }
}
