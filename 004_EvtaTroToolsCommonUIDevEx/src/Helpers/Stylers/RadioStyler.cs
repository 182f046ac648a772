/*
 * Styles the RadioGroup through Properties.Appearance, the editor's own appearance object, using
 * the window back color, font and fore color, then enables the Windows XP theme.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="RadioGroup"/>.
    /// </summary>
    internal class RadioStyler : Styler<RadioGroup>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(RadioGroup radioControl)
        {
            ApplyStyleToAppearance(radioControl.Properties.Appearance);
            SetLookAndFeel(radioControl, true);
        }
    }
}
