/*
 * Styles every TextEdit, including subclasses such as combo boxes and memos. The custom lookup and
 * combo editors receive the window style or the parent StyleHelper. Disabled memos use the
 * borderless editor StyleController, and all other editors use the bordered one. Combo boxes also
 * get a DrawItem handler for highlighted items.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Styler for <see cref="TextEdit"/>.
    /// </summary>
    internal class TextEditStyler : Styler<TextEdit>
    {
        /// <see cref="Styler{T}.ApplyStyleCore(T)" />
        protected override void ApplyStyleCore(TextEdit textEdit)
        {
            if (textEdit is PTDevxLookUpEdit lookUpEdit)
            {
                lookUpEdit.WindowStyle = CommonStyle.styles.window;
            }

            var comboBoxEdit = textEdit as ComboBoxEdit;
            if (comboBoxEdit != null)
            {
                // The handler is detached here and attached again after styling, so restyling
                // never leaves two handlers on one combo box.
                comboBoxEdit.DrawItem -= ComboBoxEdit_DrawItem;

                if (comboBoxEdit is PTDevxComboBoxEdit devexComboBoxEdit)
                {
                    devexComboBoxEdit.StyleHelper = ParentStyleHelper;
                }
            }

            // For example, a disabled MemoEdit gets no border color, while an enabled memo or any
            // non-memo editor gets the control border color.
            if (textEdit is MemoEdit memoEdit && !memoEdit.Enabled)
            {
                textEdit.StyleController = EditorNoBorderStyleController;
            }
            else
            {
                textEdit.StyleController = EditorStyleController;
            }

            SetLookAndFeel(textEdit, false);

            if (comboBoxEdit != null)
            {
                comboBoxEdit.DrawItem += ComboBoxEdit_DrawItem;
            }
        }

        private void ComboBoxEdit_DrawItem(object sender, ListBoxDrawItemEventArgs e)
        {
            if ((e.State & DrawItemState.Selected) != 0 || (e.State & DrawItemState.HotLight) != 0)
            {
                e.Appearance.BackColor = CommonStyle.styles.window.dropDownHighlightColor.ToCLRColor();
                e.Appearance.ForeColor = CommonStyle.styles.window.textBoxFont.foreColor.ToCLRColor();
            }
        }
    }
}
