using System.Collections.Generic;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.ViewModel
{
    /// <summary>
    /// The choices of the positions grid's editors.
    /// </summary>
    public interface IPositionsTableInfoProvider
    {
        void CreateSimulatedTenors();

        TenorData[] Tenors { get; }

        SymbolData[] GridSymbols { get; }

        IEnumerable<LookUpEditItem<BuySell>> BuySellItems { get; }

        LookUpEditItem<Types>[] TypesItems { get; }
    }
}
