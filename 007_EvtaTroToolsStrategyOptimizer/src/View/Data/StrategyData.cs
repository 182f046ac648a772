using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data
{
    /// <summary>
    /// The strategies, named as their pictures.
    /// </summary>
    public enum Strategy
    {
        LongCall,
        LongPut,
        ShortCallUnlimitedRisk,
        ShortPutUnlimitedRisk,
        LongCallSpread,
        LongPutSpread,
        ShortCallSpread,
        ShortPutSpread,
        LongStraddle,
        ShortStraddle,
        LongStrangle,
        ShortStrangle,
        LongCallCalendarSpread,
        LongPutCalendarSpread,
        ShortCallCalendarSpread,
        ShortPutCalendarSpread
    }

    /// <summary>
    /// A strategy with its name in the current language.
    /// </summary>
    public class StrategyData : LookUpEditItem<Strategy>
    {
        public StrategyData(ILanguageService languageService, Strategy value)
            : base(languageService.GetString("label.strategy." + value.ToString().ToLowerInvariant()), value)
        {
        }

        public string GetValue()
        {
            return DisplayText;
        }
    }
}
