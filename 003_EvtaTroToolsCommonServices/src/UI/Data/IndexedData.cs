namespace EvtaTro.Tools.Common.UI.Data
{
    /// <summary>
    /// A number listed by its position: the editor holds Index and shows Value, so equal numbers
    /// stay distinct entries.
    /// </summary>
    public class StrikeData : ILookUpEditData
    {
        public StrikeData(int index, double value)
        {
            Index = index;
            Value = value;
        }

        public int Index { get; }

        public double Value { get; }

        object ILookUpEditData.Value
        {
            get { return Index; }
        }
    }

    public class PriceData : StrikeData
    {
        public PriceData(int index, double value) : base(index, value)
        {
        }
    }

    /// <summary>
    /// A combo entry: Value is the item, Index its position in the list.
    /// </summary>
    public class RiskData
    {
        public RiskData(int index, double value)
        {
            Index = index;
            Value = value;
        }

        public int Index { get; }

        public double Value { get; }

        public override string ToString()
        {
            return Value.ToString();
        }
    }

    public enum DoubleFormat
    {
        Default,
        NO_DECIMAL,
        FOUR_DECIMAL,
        TWO_DECIMAL
    }

    public enum LookUpDateEditMode
    {
        LookUpEdit,
        DateEdit
    }

    public class LookUpDateEventArgs : System.EventArgs
    {
        public LookUpDateEventArgs(LookUpDateEditMode editMode)
        {
            EditMode = editMode;
        }

        public LookUpDateEditMode EditMode { get; }
    }
}
