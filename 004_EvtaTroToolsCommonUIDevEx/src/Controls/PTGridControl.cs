using System.Windows.Forms;
using DevExpress.XtraGrid.Views.Base;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTGridControl : DevExpress.XtraGrid.GridControl
    {
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            foreach (BaseView view in ViewCollection)
            {
                if (!view.IsVisible)
                {
                    continue;
                }

                PTBandedGridViewBase bandedView = view as PTBandedGridViewBase;
                if (bandedView != null)
                {
                    bandedView.OnPaint(e);
                }
                else
                {
                    PTToolGridView toolGridView = view as PTToolGridView;
                    if (toolGridView != null)
                    {
                        toolGridView.OnPaint(e);
                    }
                }
            }
        }
    }
}
