/*
 * Styles a BaseControl with the shared basic StyleController, which sets the window font and fore
 * color for normal and drop-down appearance but no back color, plus an XP-themed look and feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="BaseControl"/>
    /// </summary>
    internal class DefaultStyler : Styler<BaseControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(BaseControl baseControl)
        {
            baseControl.StyleController = BasicStyleController;
            SetLookAndFeel(baseControl, true);
        }
    }
}
