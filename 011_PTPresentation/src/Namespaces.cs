// Namespaces that OptionQuoteStyle.cs imports and takes nothing from.
namespace PTModels.Model
{
}

namespace PTModels.Interface
{
}

namespace PTStrings
{
}
