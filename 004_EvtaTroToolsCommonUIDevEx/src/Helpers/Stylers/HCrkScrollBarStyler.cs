/*
 * Passes the window style to the PTHCrkScrollBar's UpdatePainterStyle, which decides how the bar
 * is painted; look and feel is not touched.
 */
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="PTHCrkScrollBar"/>.
    /// </summary>
    internal class HCrkScrollBarStyler : Styler<PTHCrkScrollBar>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(PTHCrkScrollBar control)
        {
            control.UpdatePainterStyle(CommonStyle.styles.window);
        }
    }
}
