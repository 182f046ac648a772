/*
 * Gives a SimpleButton the window font and fore color, the window's button back color and a 3D
 * border drawn in the control border color.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="SimpleButton"/>
    /// </summary>
    internal class ButtonStyler : Styler<SimpleButton>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(SimpleButton button)
        {
            button.Appearance.Font = CommonStyle.styles.window.font.ToCLRFont();
            button.Appearance.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();
            button.Appearance.BackColor = CommonStyle.styles.window.buttonBackColor.ToCLRColor();

            button.BorderStyle = BorderStyles.Style3D;
            button.Appearance.BorderColor = CommonStyle.styles.window.controlBorderColor.ToCLRColor();

            // The second argument turns on the Windows XP theme in the button's look and feel.
            SetLookAndFeel(button, true);
        }
    }
}
