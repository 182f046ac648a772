/*
 * Grid view that uses the PT versions of the checked column filter popup and scroll info, so its
 * scroll bars use the default window style. OnPaint fills the corner square left between the two
 * scroll bars.
 */
using System.Drawing;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Scrolling;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTToolGridView : GridView
    {
        public PTToolGridView()
            :this(null) { }

        public PTToolGridView(GridControl gc)
            : base(gc)
        {
        }

        #region Scrollbars configuration

        protected override CheckedColumnFilterPopup CreateCheckedFilterPopup(GridColumn column, Control ownerControl, object creator)
        {
            return new PTCheckedColumnFilterPopup(this, column, ownerControl, creator);
        }
        
        protected override ScrollInfo CreateScrollInfo()
        {
            return new PTToolScrollInfo(this);
        }
 
        #endregion

        /// <summary>
        /// Paints only when both scroll bars are visible. The corner starts at the vertical bar's
        /// left and bottom edges. For example, a 300x200 grid with a horizontal bar 283 wide and a
        /// vertical bar 183 high gets a 17x17 square, filled with the empty-area back color.
        /// </summary>
        internal void OnPaint(PaintEventArgs e)
        {
            if (ScrollInfo.HScrollVisible && ScrollInfo.VScrollVisible)
            {
                Rectangle bottomLeft = new Rectangle(ScrollInfo.VScrollRect.Left, ScrollInfo.VScrollRect.Bottom,
                                                     GridControl.Width - ScrollInfo.HScrollRect.Width,
                                                     GridControl.Height - ScrollInfo.VScrollRect.Height);
                using(Brush b = new SolidBrush(Appearance.Empty.BackColor))
                {
                    e.Graphics.FillRectangle(b, bottomLeft);
                }
            }            
        }
    }
}
