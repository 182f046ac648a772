using Microsoft.VisualBasic;

namespace Models.Logger
{
    /// <summary>
    /// The answer to a non-modal question, with the data the asker handed in.
    /// </summary>
    public class MessageBoxResults
    {
        public MsgBoxResult Result { get; set; }

        public object[] ExtraData { get; set; }
    }
}
