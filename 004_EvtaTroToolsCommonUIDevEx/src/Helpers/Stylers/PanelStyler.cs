/*
 * Gives a PanelControl's appearance the window back color, font and fore color with the use flags
 * set, then enables the Windows XP theme.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="PanelControl"/>.
    /// </summary>
    internal class PanelStyler : Styler<PanelControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(PanelControl panelControl)
        {
            ApplyStyleToAppearance(panelControl.Appearance);
            SetLookAndFeel(panelControl, true);
        }
    }
}
