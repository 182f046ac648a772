namespace Models
{
    /// <summary>
    /// The units in one lot of an instrument. With nothing known of the instrument a lot is one
    /// unit; the program's LotSizerAdapter reads the size from each instrument's price settings.
    /// </summary>
    public class LotSizer : InstrumentVisitor<uint>
    {
        public uint visit(FX visitee)
        {
            return 1;
        }

        public uint visit(CFD visitee)
        {
            return 1;
        }

        public uint visit<U>(Option<U> visitee)
            where U : Underlying
        {
            return 1;
        }
    }
}
