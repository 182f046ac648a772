using System.Windows.Controls;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Buy or sell button of the options ticket.
    /// </summary>
    public class OptionOrderButton : Button
    {
    }
}
