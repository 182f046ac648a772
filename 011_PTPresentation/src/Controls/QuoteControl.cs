using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using PTPresentation.Commands;

namespace PTPresentation.Controls
{
    /// <summary>
    /// The sell and buy buttons of a quote, bound to the Sell and Buy order commands and showing
    /// their texts.
    /// </summary>
    public class QuoteControl : UserControl
    {
        internal readonly Button sellButton = new Button { Command = OrderCommands.Sell };

        internal readonly Button buyButton = new Button { Command = OrderCommands.Buy };

        public QuoteControl()
        {
            this.sellButton.SetBinding(ContentProperty, new Binding("Text") { Source = OrderCommands.Sell });
            this.buyButton.SetBinding(ContentProperty, new Binding("Text") { Source = OrderCommands.Buy });
            UniformGrid buttons = new UniformGrid { Columns = 2 };
            buttons.Children.Add(this.sellButton);
            buttons.Children.Add(this.buyButton);
            this.Content = buttons;
        }
    }
}
