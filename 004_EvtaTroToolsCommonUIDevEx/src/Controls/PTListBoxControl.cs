using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTListBoxControl : DevExpress.XtraEditors.ListBoxControl
    {
        ListBoxControlHelper m_helper;

        public PTListBoxControl()
        {
            m_helper = new ListBoxControlHelper(this);
        }
    }
}
