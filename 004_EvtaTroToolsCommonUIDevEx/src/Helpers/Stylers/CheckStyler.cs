/*
 * Gives a CheckEdit the styler's shared main StyleController, which carries the window back color,
 * font and fore color, and a look and feel with the Windows XP theme.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="CheckEdit"/>.
    /// </summary>
    internal class CheckStyler : Styler<CheckEdit>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(CheckEdit checkEdit)
        {
            checkEdit.StyleController = MainStyleController;
            SetLookAndFeel(checkEdit, true);
        }
    }
}
