using EvtaTro.Tools.Common.UI.Data;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.Common.Utilities.Extensions
{
    public static class TypesExtensions
    {
        public static bool IsOption(this Types type)
        {
            return type == Types.Call || type == Types.Put;
        }

        public static fxbOptionType ToOptionType(this Types type)
        {
            return type == Types.Put ? fxbOptionType.Put : fxbOptionType.Call_;
        }
    }
}
