using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class OfficeData : LookUpEditItem<long>
    {
        public OfficeData(string displayText, long value) : base(displayText, value)
        {
        }
    }

    public class CustomerData : LookUpEditItem<long>
    {
        public CustomerData(string displayText, long value) : base(displayText, value)
        {
        }
    }

    public class SymbolDoubleClickEventArgs : EventArgs
    {
        public SymbolDoubleClickEventArgs(int symbol)
        {
            Symbol = symbol;
        }

        public int Symbol { get; }
    }
}
