using DevExpress.LookAndFeel;
using DevExpress.Skins;
using DevExpress.XtraEditors;
using DevExpress.XtraTab;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class TabStyler : Styler<XtraTabControl>
    {
        protected override void ApplyStyleCore(XtraTabControl tabControl)
        {
            ApplyStyleToTabControl(tabControl);

            SetLookAndFeel(tabControl, false);
        }

        void ApplyStyleToTabControl(XtraTabControl tabControl)
        {
            ApplyStyleToAppearance(tabControl.Appearance);

            ApplyStyleToHeaderAppearance(tabControl);

            ApplyStyleToAppearance(tabControl.AppearancePage.PageClient);
            tabControl.AppearancePage.PageClient.BorderColor = CommonStyle.styles.window.controlBorderColor.ToCLRColor();
        }

        void ApplyStyleToHeaderAppearance(XtraTabControl tabControl)
        {
            RadItemStyle headerStyle = CommonStyle.styles.radItem;

            tabControl.AppearancePage.Header.Font = headerStyle.unselectedStyle.font.ToCLRFont();
            tabControl.AppearancePage.Header.ForeColor = headerStyle.unselectedStyle.font.foreColor.ToCLRColor();
            tabControl.AppearancePage.Header.BackColor = headerStyle.unselectedStyle.backColor.ToCLRColor();
            tabControl.AppearancePage.Header.BackColor2 = headerStyle.unselectedStyle.backColor2.ToCLRColor();
            tabControl.AppearancePage.Header.Options.UseBackColor = true;
            
            tabControl.AppearancePage.HeaderActive.Font = headerStyle.selectedStyle.font.ToCLRFont();
            tabControl.AppearancePage.HeaderActive.ForeColor = headerStyle.selectedStyle.font.foreColor.ToCLRColor();
            tabControl.AppearancePage.HeaderActive.BackColor = headerStyle.selectedStyle.backColor.ToCLRColor();
            tabControl.AppearancePage.HeaderActive.BackColor2 = headerStyle.selectedStyle.backColor2.ToCLRColor();
            tabControl.AppearancePage.HeaderActive.Options.UseBackColor = true;
        }
    }
}
