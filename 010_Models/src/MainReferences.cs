namespace Models
{
    /// <summary>
    /// The program's string table, as the models read it.
    /// </summary>
    public interface IStrings
    {
        string GetValue(string key);
    }

    /// <summary>
    /// References the program hands to the models at its start.
    /// </summary>
    public static class MainReferences
    {
        public static IStrings Strings
        {
            get;
            set;
        }
    }
}
