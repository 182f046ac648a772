/*
 * Banded grid view that supplies PTToolScrollInfo through CustomScrollInfo, so its scroll bars use
 * the default window style. Each read of that property builds a new instance.
 */
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Scrolling;
using DevExpress.XtraGrid.Views.Base;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTToolBandedGridView : PTBandedGridViewBase
    {
        public PTToolBandedGridView()
            :this(null) { }

        public PTToolBandedGridView(GridControl gc)
            : base(gc)
        {
        }

        protected override ScrollInfo CustomScrollInfo
        {
            get { return new PTToolScrollInfo(this); }
        }
    }
}
