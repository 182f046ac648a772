/*
 * Passes the window style to the PTVCrkScrollBar's UpdatePainterStyle, which decides how the bar
 * is painted; look and feel is not touched.
 */
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="PTVCrkScrollBar"/>.
    /// </summary>
    internal class VCrkScrollBarStyler : Styler<PTVCrkScrollBar>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(PTVCrkScrollBar control)
        {
            control.UpdatePainterStyle(CommonStyle.styles.window);
        }
    }
}
