using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.Common.UI.Data
{
    public enum Types
    {
        None,
        Call,
        Put,
        Cash,
        Forward
    }

    public enum BuySell
    {
        Buy,
        Sell
    }

    /// <summary>
    /// An option type with its text in the current language; None shows blank.
    /// </summary>
    public class TypeData : LookUpEditItem<Types>
    {
        public TypeData(ILanguageService languageService, Types value)
            : base(value == Types.None ? string.Empty : languageService.GetString("lbl.order.type." + value.ToString().ToLowerInvariant()), value)
        {
        }
    }
}
