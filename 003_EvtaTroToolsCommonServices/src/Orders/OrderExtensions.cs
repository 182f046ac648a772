/*
 * Builds a multi-line text description of an order being opened, with one labelled line for each
 * field. When the order is also an option order, indented strike, option type and expiry lines
 * follow.
 */
namespace EvtaTro.Tools.Common.Services.Orders
{
    using BridgeTraderInterfaces;
    using System.Text;

    public static class OrderExtensions
    {
        public static string GetInfo(this IOrderOpen order)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("New order:");
            // AppendFormat writes no line break of its own, so each field is followed by an
            // AppendLine call to end its line.
            sb.AppendFormat("Quantity: {0}", order.Quantity);
            sb.AppendLine();
            sb.AppendFormat("Symbol: {0}", order.Symbol);
            sb.AppendLine();
            sb.AppendFormat("BuyIndicator: {0}", order.BuyIndicator);
            sb.AppendLine();
            sb.AppendFormat("OrderType: {0}", order.OrderType);
            sb.AppendLine();
            sb.AppendFormat("RequestedPrice: {0}", order.RequestedPrice);
            sb.AppendLine();
            sb.AppendFormat("PersonNumber: {0}", order.PersonNumber);
            sb.AppendLine();

            // The option block is added only when the object also implements IOrderOpenOption.
            // Other orders end after the PersonNumber line.
            if (order is BridgeTraderInterfaces.IOrderOpenOption)
            {
                IOrderOpenOption option = order as IOrderOpenOption;
                
                sb.AppendLine("   Open Option:");
                sb.AppendFormat("   Strike: {0}", option.Strike);
                sb.AppendLine();
                sb.AppendFormat("   OptionType: {0}", option.OptionType);
                sb.AppendLine();
                sb.AppendFormat("   ExpireDate: {0}", option.ExpireDate);
                sb.AppendLine();
            }

            return sb.ToString();
        }
    }
}
