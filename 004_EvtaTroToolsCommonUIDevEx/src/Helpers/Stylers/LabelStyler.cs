/*
 * Gives a LabelControl the shared main StyleController, so labels take the window back color, font
 * and fore color, and turns on the Windows XP theme.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="LabelControl"/>.
    /// </summary>
    internal class LabelStyler : Styler<LabelControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(LabelControl control)
        {
            control.StyleController = MainStyleController;
            SetLookAndFeel(control, true);
        }
    }
}
