/*
 * Styles a GridControl in three layers. The control itself takes the window back color, font and
 * fore color. Its main GridView gets row fonts, header panel colors, and even, odd and focused row
 * colors. Every column header, and for a BandedGridView every band header, gets the grid header
 * gradient, font and colors. Optional gradient colors are applied only when the style defines
 * them, and look and feel is set without the Windows XP theme.
 */
using System.Drawing.Drawing2D;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="GridControl"/>.
    /// </summary>
    internal class GridStyler : Styler<GridControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(GridControl gridControl)
        {
            ApplyStyleToGrid(gridControl);
            // False keeps the Windows XP theme off for grids, unlike the button, label and panel
            // stylers.
            SetLookAndFeel(gridControl, false);
        }

        private void ApplyStyleToGrid(GridControl gridControl)
        {
            gridControl.BackColor = CommonStyle.styles.window.backColor.ToCLRColor();
            gridControl.Font = CommonStyle.styles.window.font.ToCLRFont();
            gridControl.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();
            // Only MainView is styled. BandedGridView derives from GridView, so a banded main view
            // passes both checks: its columns are styled first, then its bands.
            if (gridControl.MainView is GridView)
            {
                ApplyStyleToGridView((GridView)gridControl.MainView);
            }
            if (gridControl.MainView is BandedGridView)
            {
                ApplyStyleToBandedGridView((BandedGridView)gridControl.MainView);
            }
        }

        private void ApplyStyleToBandedGridView(BandedGridView bandedGridView)
        {
            // Band headers go through the same header routine as column headers, so both header
            // rows get the same gradient, font and colors.
            foreach (GridBand gridBand in bandedGridView.Bands)
            {
                ApplyStyleToGridHeader(gridBand.AppearanceHeader);
            }
        }

        private void ApplyStyleToGridView(GridView gridView)
        {
            WindowStyle windowStyle = CommonStyle.styles.window;
            GridStyle gridStyle = CommonStyle.styles.grid;

            // The window back color is the default for the empty area below the last row; it is
            // replaced further down when backColorEmpty is set.
            gridView.Appearance.Empty.BackColor = windowStyle.backColor.ToCLRColor();

            gridView.Appearance.Row.Font = gridStyle.fontRow.ToCLRFont();
            gridView.Appearance.Row.ForeColor = gridStyle.fontRow.foreColor.ToCLRColor();
            // The Use flags make the view honor these appearance values instead of its own
            // defaults.
            gridView.Appearance.Row.Options.UseForeColor = true;
            gridView.Appearance.Row.Font = gridStyle.fontRow.ToCLRFont();
            gridView.Appearance.Row.Options.UseFont = true;

            gridView.Appearance.HeaderPanel.BackColor = gridStyle.backColorHeaderPanel.ToCLRColor();
            gridView.Appearance.HeaderPanel.Options.UseBackColor = true;
            gridView.Appearance.HeaderPanel.BorderColor = windowStyle.controlBorderColor.ToCLRColor();
            gridView.Appearance.HeaderPanel.Options.UseBorderColor = true;

            // Even-row appearance is enabled whatever the style holds. The top color fills the
            // row, and when a bottom color exists the row is drawn as a vertical gradient from top
            // to bottom.
            gridView.OptionsView.EnableAppearanceEvenRow = true;
            if (gridStyle.backColorEvenRowTop != null)
            {
                gridView.Appearance.EvenRow.BackColor = gridStyle.backColorEvenRowTop.ToCLRColor();
                gridView.Appearance.EvenRow.Options.UseBackColor = true;
            }
            if (gridStyle.backColorEvenRowBottom != null)
            {
                gridView.Appearance.EvenRow.BackColor2 = gridStyle.backColorEvenRowBottom.ToCLRColor();
                gridView.Appearance.EvenRow.Options.UseBackColor = true;
                gridView.Appearance.EvenRow.GradientMode = LinearGradientMode.Vertical;
            }

            // Odd rows follow the same rule as even rows, with their own pair of optional colors.
            gridView.OptionsView.EnableAppearanceOddRow = true;
            if (gridStyle.backColorOddRowTop != null)
            {
                gridView.Appearance.OddRow.BackColor = gridStyle.backColorOddRowTop.ToCLRColor();
                gridView.Appearance.OddRow.Options.UseBackColor = true;
            }
            if (gridStyle.backColorOddRowBottom != null)
            {
                gridView.Appearance.OddRow.BackColor2 = gridStyle.backColorOddRowBottom.ToCLRColor();
                gridView.Appearance.OddRow.Options.UseBackColor = true;
                gridView.Appearance.OddRow.GradientMode = LinearGradientMode.Vertical;
            }

            // The mouseOverHighlight colors go to the FocusedRow appearance, with the same
            // top-and-bottom gradient rule as the row colors.
            if (gridStyle.mouseOverHighlightColorTop != null)
            {
                gridView.Appearance.FocusedRow.BackColor = gridStyle.mouseOverHighlightColorTop.ToCLRColor();
                gridView.Appearance.FocusedRow.Options.UseBackColor = true;
            }
            if (gridStyle.mouseOverHighlightColorBottom != null)
            {
                gridView.Appearance.FocusedRow.BackColor2 = gridStyle.mouseOverHighlightColorBottom.ToCLRColor();
                gridView.Appearance.FocusedRow.Options.UseBackColor = true;
                gridView.Appearance.FocusedRow.GradientMode = LinearGradientMode.Vertical;
            }
            // The focused row uses the normal row text color, so its text color does not change
            // when focus moves.
            if (gridStyle.fontRow.foreColor != null)
            {
                gridView.Appearance.FocusedRow.ForeColor = gridStyle.fontRow.foreColor.ToCLRColor();
                gridView.Appearance.FocusedRow.Options.UseForeColor = true;
            }

            if (gridStyle.backColorEmpty != null)
            {
                gridView.Appearance.Empty.BackColor = gridStyle.backColorEmpty.ToCLRColor();
            }

            // Each GridColumn carries its own AppearanceHeader, so column headers are styled one
            // at a time.
            foreach (GridColumn gridColumn in gridView.Columns)
            {
                ApplyStyleToGridHeader(gridColumn.AppearanceHeader);
            }
        }

        /// <summary>
        /// Shared header routine. A defined top color sets the back color, and a defined bottom
        /// color adds a vertical gradient. Font and fore color always come from the grid header
        /// font, and border color from the window style. For example, a top color with a null
        /// bottom color gives a flat header in the top color.
        /// </summary>
        private void ApplyStyleToGridHeader(AppearanceObject headerAppearance)
        {
            if (CommonStyle.styles.grid.backColorHeaderTop != null)
            {
                headerAppearance.BackColor = CommonStyle.styles.grid.backColorHeaderTop.ToCLRColor();
                headerAppearance.Options.UseBackColor = true;
            }
            if (CommonStyle.styles.grid.backColorHeaderBottom != null)
            {
                headerAppearance.BackColor2 = CommonStyle.styles.grid.backColorHeaderBottom.ToCLRColor();
                headerAppearance.Options.UseBackColor = true;
                headerAppearance.GradientMode = LinearGradientMode.Vertical;
            }

            headerAppearance.Font = CommonStyle.styles.grid.fontHeader.ToCLRFont();
            headerAppearance.Options.UseFont = true;
            headerAppearance.ForeColor = CommonStyle.styles.grid.fontHeader.foreColor.ToCLRColor();
            headerAppearance.Options.UseForeColor = true;
            headerAppearance.BorderColor = CommonStyle.styles.window.controlBorderColor.ToCLRColor();
        }
    }
}
