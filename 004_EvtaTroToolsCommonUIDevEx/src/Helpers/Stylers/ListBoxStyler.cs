/*
 * Styles any BaseListBoxControl with the shared editor StyleController, which uses the text box
 * font and colors and the control border color. It also hooks DrawItem so selected or hot-tracked
 * items are painted in the drop-down highlight color.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="BaseListBoxControl"/>.
    /// </summary>
    internal class ListBoxStyler : Styler<BaseListBoxControl>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(BaseListBoxControl listBoxControl)
        {
            // Removing the handler before adding it back means a list box styled twice does not
            // end up with two DrawItem handlers.
            listBoxControl.DrawItem -= ListBoxControl_DrawItem;

            listBoxControl.StyleController = EditorStyleController;
            SetLookAndFeel(listBoxControl, true);

            listBoxControl.DrawItem += ListBoxControl_DrawItem;
        }

        private void ListBoxControl_DrawItem(object sender, ListBoxDrawItemEventArgs e)
        {
            if ((e.State & DrawItemState.Selected) != 0 || (e.State & DrawItemState.HotLight) != 0)
            {
                e.Appearance.BackColor = CommonStyle.styles.window.dropDownHighlightColor.ToCLRColor();
                e.Appearance.ForeColor = CommonStyle.styles.window.textBoxFont.foreColor.ToCLRColor();
            }
        }
    }
}
