namespace EvtaTro.Tools.Common.UI.Data
{
    /// <summary>
    /// An entry of a look-up editor; Value is the value the editor holds (its ValueMember).
    /// </summary>
    public interface ILookUpEditData
    {
        object Value { get; }
    }

    /// <summary>
    /// An entry bound by the names "Value" and "DisplayText". A class, so that a list's entries can
    /// be relabelled in place.
    /// </summary>
    public class LookUpEditItem<T> : ILookUpEditData
    {
        public LookUpEditItem(string displayText, T value)
        {
            DisplayText = displayText;
            Value = value;
        }

        public T Value { get; }

        public string DisplayText { get; set; }

        object ILookUpEditData.Value
        {
            get { return Value; }
        }
    }

    public class SymbolData : LookUpEditItem<int>
    {
        public SymbolData(string displayText, int value) : base(displayText, value)
        {
        }
    }

    public class TenorData : LookUpEditItem<System.DateTime>
    {
        public TenorData(string displayText, System.DateTime value) : base(displayText, value)
        {
        }
    }
}
