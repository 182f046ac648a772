using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Helper class for TextEdit controls.
    /// </summary>
    public static class TextBoxHelper
    {
        /// <summary>
        /// Sets a TextEdit to readonly.
        /// </summary>
        /// <param name="textEdit">The control being set to readonly</param>
        public static void SetReadOnly(TextEdit textEdit)
        {
            // Only the editor's ReadOnly property changes; Enabled is not touched.
            textEdit.Properties.ReadOnly = true;
        }
    }
}
