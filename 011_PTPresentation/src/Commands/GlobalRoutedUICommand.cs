/*
 * Routed UI command whose label comes from a supplied function, which is called at construction
 * and again on each UpdateText call, raising PropertyChanged for Text so bindings re-read it.
 */
using System.Windows.Input;
using System;
using System.ComponentModel;

namespace PTPresentation.Commands
{
    public class GlobalRoutedUICommand : RoutedUICommand, INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        private readonly Func<String> texter;
        public GlobalRoutedUICommand(Func<string> texter, string name, Type ownerType) : base(texter(), name, ownerType)
        {
            this.texter = texter;
        }

        public void UpdateText()
        {
            Text = texter();
            // The event is raised only when a handler is subscribed.
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs("Text"));
        }
    }
}
