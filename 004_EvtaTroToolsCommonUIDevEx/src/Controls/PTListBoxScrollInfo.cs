using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTListBoxScrollInfo : PTListBoxScrollInfoBase
    {
        public PTListBoxScrollInfo(BaseListBoxControl container)
            : base(container)
        {
        }

        protected override IScrollBarStyle ScrollBarStyle
        {
            get
            {
                CommonStyle commonStyle = new CommonStyle();
                commonStyle.Reset();
                return commonStyle.styles.window;

            }
        }
    }
}
