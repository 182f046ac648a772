/*
 * Declares sixteen static order commands and three quote commands as shared, read-only instances.
 * Each order command receives a lambda for its display text, a name and IPTOrder as owner type.
 * Most lambdas read a property of Util.Strings.Instance; the rest return a fixed literal.
 * UpdateTexts finds the order commands by reflection and calls UpdateText on each, so every one is
 * refreshed in a single call. Both classes have private constructors, so callers use only the
 * static fields.
 */
using System.Reflection;
using System.Windows.Input;

using PTPresentation.Models;

namespace PTPresentation.Commands
{
    public class OrderCommands
    {
        /// <summary>
        /// The text is given as a lambda rather than a string, so each call of it reads whatever
        /// value Util.Strings.Instance.buy holds at that moment.
        /// </summary>
        public static readonly GlobalRoutedUICommand Buy =
            new GlobalRoutedUICommand(() => Util.Strings.Instance.buy, "Buy", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Sell =
            new GlobalRoutedUICommand(() => Util.Strings.Instance.sell, "Sell", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Bid =
            new GlobalRoutedUICommand(() => Util.Strings.Instance.bid, "Bid", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Offer =
            new GlobalRoutedUICommand(() => Util.Strings.Instance.offer, "Offer", typeof(IPTOrder));

        /// <summary>
        /// This lambda returns a literal equal to the command name, so its text never depends on
        /// Util.Strings. The same holds for DepthSell, DepthBuySell, OrderTicketChanged,
        /// DealableRequestChanged and PriceInTypeChanged.
        /// </summary>
        public static readonly GlobalRoutedUICommand DepthBuy =
            new GlobalRoutedUICommand(() => "DepthBuy", "DepthBuy", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DepthSell =
            new GlobalRoutedUICommand(() => "DepthSell", "DepthSell", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DepthBuySell =
            new GlobalRoutedUICommand(() => "DepthBuySell", "DepthBuySell", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand StrategyChanged =
            new GlobalRoutedUICommand(() => Util.Strings.Instance.strategy_type, "StrategyChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand OrderTicketChanged =
            new GlobalRoutedUICommand(() => "OrderTicketChanged", "OrderTicketChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DealableRequestChanged =
                    new GlobalRoutedUICommand(() => "DealableRequestChanged", "DealableRequestChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand PriceInTypeChanged =
                            new GlobalRoutedUICommand(() => "PriceInTypeChanged", "PriceInTypeChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Close =
                    new GlobalRoutedUICommand(() => Util.Strings.Instance.close, "Close", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Cancel =
                            new GlobalRoutedUICommand(() => Util.Strings.Instance.cancel, "Cancel", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand ManageRisk =
                            new GlobalRoutedUICommand(() => Util.Strings.Instance.manage_risk, "Manage Risk", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand ViewBlotter =
                            new GlobalRoutedUICommand(() => Util.Strings.Instance.view_in_blotter, "View in blotter", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand ViewDetails =
                            new GlobalRoutedUICommand(() => Util.Strings.Instance.view_details, "View details", typeof(IPTOrder));

        // This Private Constructor prevents an instance of this class from
        // being instanciated
        private OrderCommands()
        {
        }

        /// <summary>
        /// Adding a command only needs a new public static field of type GlobalRoutedUICommand,
        /// because this loop finds commands by reflection rather than from a fixed list.
        /// </summary>
        public static void UpdateTexts()
        { //Updates the commands declared in this class
            // GetFields() with no binding flags returns only public fields, so a private command
            // field would be left out of the refresh. QuoteCommands is a separate type and is
            // never walked here.
            foreach (FieldInfo field in typeof(OrderCommands).GetFields())
            {
                // GetValue(null) reads the static field. A null value, or a value of another type,
                // fails the pattern and is skipped. With the sixteen fields above, this makes
                // sixteen UpdateText calls.
                if (field.GetValue(null) is GlobalRoutedUICommand command)
                {
                    command.UpdateText();
                }
            }
        }
    }

    /// <summary>
    /// These are plain RoutedUICommand instances built with no text or name, and nothing refreshes
    /// them the way UpdateTexts refreshes the order commands.
    /// </summary>
    public class QuoteCommands
    {
        // This Private Constructor prevents an instance of this class from
        // being instanciated
        private QuoteCommands()
        {
        }

        //Create the commands that are exposed for the application
        public static readonly RoutedUICommand CutCommand = new RoutedUICommand();
        public static readonly RoutedUICommand CopyCommand = new RoutedUICommand();
        public static readonly RoutedUICommand PasteCommand = new RoutedUICommand();
    }
}
