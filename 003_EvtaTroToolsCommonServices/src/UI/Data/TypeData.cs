using System.Linq;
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

        /// <summary>The entries of the types, in the order given.</summary>
        public static LookUpEditItem<Types>[] Items(ILanguageService languageService, params Types[] types)
        {
            return types.Select(t => (LookUpEditItem<Types>)new TypeData(languageService, t)).ToArray();
        }

        /// <summary>The entries of buy and sell.</summary>
        public static LookUpEditItem<BuySell>[] BuySellItems(ILanguageService languageService)
        {
            return new[] { new LookUpEditItem<BuySell>(languageService.GetString("lbl.order.buy"), BuySell.Buy), new LookUpEditItem<BuySell>(languageService.GetString("lbl.order.sell"), BuySell.Sell) };
        }
    }
}
