/*
 * Styles both the caption and the body of a GroupControl with the window back color, font and fore
 * color, with the back and fore color flags on, then enables the Windows XP theme.
 */
using DevExpress.XtraEditors;
using GroupControl = DevExpress.XtraEditors.GroupControl;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="GroupControl"/>
    /// </summary>
    internal class GroupStyler : Styler<GroupControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(GroupControl control)
        {
            ApplyStyleToAppearance(control.AppearanceCaption);
            ApplyStyleToAppearance(control.Appearance);
            SetLookAndFeel(control, true);
        }
    }
}
