/*
 * Lookup popup painter that redraws the selected row in the application's window style. After the
 * base drawing, the selected row gets the base highlight bar, or if that fails, a fill in
 * dropDownHighlightColor. Each column's text is then drawn again in the text box font and colour.
 */
using DevExpress.Utils.Drawing;
using System.Drawing;
using DevExpress.XtraEditors.Popup;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    internal class PTPopupLookUpFormPainter : PopupLookUpFormPainter
    {
        private readonly IWindowStyle m_style;

        public PTPopupLookUpFormPainter(IWindowStyle style)
        {
            m_style = style;
        }

        protected override void DrawRow(PopupFormGraphicsInfoArgs info, LookUpRowInfo row, PopupLookUpEditFormViewInfo vi)
        {
            base.DrawRow(info, row, vi);

            if (row.RowIndex == vi.SelectedIndex)
            {
                // Filling the row covers the text the base drew, which is why the cell text is
                // drawn again below.
                if(!DrawHighlightedBar(info, row, vi))
                {
                    using (Brush b = new SolidBrush(m_style.dropDownHighlightColor.ToColor()))
                    {
                        info.Graphics.FillRectangle(b, row.Bounds);
                    }
                } 

                for (int i = 0; i < vi.Headers.Count; i++)
                {
                    // Skips the auto-search column while search text is present, leaving that cell
                    // as the base or the fill left it.
                    if (vi.AutoSearchHeaderIndex != i || string.IsNullOrEmpty(vi.SearchText))
                    {
                        LookUpColumnHeaderObjectInfoArgs header = (LookUpColumnHeaderObjectInfoArgs)vi.Headers[i];
                        vi.CellFormat.Alignment = header.Alignment;

                        using (Brush textBrush = new SolidBrush(m_style.textBoxFont.foreColor.ToColor()))
                        {
                            // Insets the text 2 pixels on each side: a header at Left 10 with
                            // Width 80 gives text from x 12 across 76 pixels.
                            Rectangle rect = new Rectangle(header.Bounds.Left + 2, row.Bounds.Top, header.Bounds.Width - 4, row.Bounds.Height);
                            info.Cache.DrawString(row.RecordStrings[i], m_style.textBoxFont.ToFont(), textBrush, rect, vi.CellFormat);
                        }
                    }
                }
            }
        }
    }
}
