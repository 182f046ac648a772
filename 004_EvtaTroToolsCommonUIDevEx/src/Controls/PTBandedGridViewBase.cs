using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Scrolling;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public abstract class PTBandedGridViewBase : BandedGridView
    {
        protected abstract ScrollInfo CustomScrollInfo { get; }

        protected PTBandedGridViewBase() { }

        protected PTBandedGridViewBase(DevExpress.XtraGrid.GridControl gc)
            : base(gc) { }

        protected override CheckedColumnFilterPopup CreateCheckedFilterPopup(GridColumn column, Control ownerControl, object creator)
        {
            return new PTCheckedColumnFilterPopup(this, column, ownerControl, creator);
        }

        protected override ScrollInfo CreateScrollInfo()
        {
            return CustomScrollInfo;
        }

        internal void OnPaint(PaintEventArgs e)
        {
            if (ScrollInfo.HScrollVisible && ScrollInfo.VScrollVisible)
            {
                Rectangle rectangle = new Rectangle(ScrollInfo.VScrollRect.Left, ScrollInfo.VScrollRect.Bottom, GridControl.Width - ScrollInfo.HScrollRect.Width, GridControl.Height - ScrollInfo.VScrollRect.Height);
                using (Brush brush = new SolidBrush(Appearance.Empty.BackColor))
                {
                    e.Graphics.FillRectangle(brush, rectangle);
                }
            }
        }
    }
}
