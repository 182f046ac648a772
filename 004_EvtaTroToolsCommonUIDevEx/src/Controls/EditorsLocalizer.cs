using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class EditorsLocalizer : Localizer
    {
        private readonly ILanguageService m_LanguageService;

        public EditorsLocalizer(ILanguageService languageService)
        {
            m_LanguageService = languageService;
        }

        /// <summary>
        /// Localize DevEx strings through the language service.
        /// </summary>
        public override string GetLocalizedString(StringId id)
        {
            switch (id)
            {
                case StringId.DateEditToday:
                    //Localize "Today" button
                    return m_LanguageService.GetString("tools.dateedit.btn.today");
                case StringId.DateEditClear:
                    //Localize the clear button
                    return m_LanguageService.GetString("tools.dateedit.btn.clear");
            }

            return base.GetLocalizedString(id);
        }
    }
}
