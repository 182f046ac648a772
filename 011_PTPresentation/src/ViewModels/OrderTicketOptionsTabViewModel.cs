using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using Models.Application;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// State of the options ticket tab: strike and prices with their ranges, steps and decimals,
    /// the expiry choice and the buy and sell buttons. Each change of value raises PropertyChanged
    /// with the property's name. The tab calls the On... methods by name when the user acts; they
    /// do nothing here and are for a ticket that knows prices and accounts to override.
    /// </summary>
    public class OrderTicketOptionsTabViewModel : INotifyPropertyChanged
    {
        private decimal optionsStrike;
        private decimal optionsStrikeMinimum;
        private decimal optionsStrikeMaximum;
        private decimal optionsStrikeIncrement;
        private int optionsStrikeDecimalPlaces;
        private string optionStrikeToolTipText;
        private decimal requestedPrice;
        private decimal requestedPriceMinimum;
        private decimal requestedPriceMaximum;
        private decimal requestedPriceIncrement;
        private int requestedPriceDecimalPlaces;
        private decimal requestedContingentStop;
        private decimal requestedContingentStopMinimum;
        private decimal requestedContingentStopMaximum;
        private decimal requestedContingentStopIncrement;
        private int requestedContingentStopDecimalPlaces;
        private decimal requestedContingentLimit;
        private decimal requestedContingentLimitMinimum;
        private decimal requestedContingentLimitMaximum;
        private decimal requestedContingentLimitIncrement;
        private int requestedContingentLimitDecimalPlaces;
        private IList<PTListItem<ExpiryDisplay>> optionsExpiriesCollection = new List<PTListItem<ExpiryDisplay>>();
        private int optionsExpirySelectedIndex = -1;
        private bool optionsExpiriesIsReadOnly;
        private bool optionsExpiriesIsEditable;
        private Visibility optionsDatePickerVisibility = Visibility.Collapsed;
        private string expiryText = string.Empty;
        private string datePickerText = string.Empty;
        private bool isBuyButtonEnabled;
        private bool isSellButtonEnabled;

        public event PropertyChangedEventHandler PropertyChanged;

        public decimal OptionsStrike { get { return optionsStrike; } set { Set(ref optionsStrike, value); } }
        public decimal OptionsStrikeMinimum { get { return optionsStrikeMinimum; } set { Set(ref optionsStrikeMinimum, value); } }
        public decimal OptionsStrikeMaximum { get { return optionsStrikeMaximum; } set { Set(ref optionsStrikeMaximum, value); } }
        public decimal OptionsStrikeIncrement { get { return optionsStrikeIncrement; } set { Set(ref optionsStrikeIncrement, value); } }
        public int OptionsStrikeDecimalPlaces { get { return optionsStrikeDecimalPlaces; } set { Set(ref optionsStrikeDecimalPlaces, value); } }
        public string OptionStrikeToolTipText { get { return optionStrikeToolTipText; } set { Set(ref optionStrikeToolTipText, value); } }

        public decimal RequestedPrice { get { return requestedPrice; } set { Set(ref requestedPrice, value); } }
        public decimal RequestedPriceMinimum { get { return requestedPriceMinimum; } set { Set(ref requestedPriceMinimum, value); } }
        public decimal RequestedPriceMaximum { get { return requestedPriceMaximum; } set { Set(ref requestedPriceMaximum, value); } }
        public decimal RequestedPriceIncrement { get { return requestedPriceIncrement; } set { Set(ref requestedPriceIncrement, value); } }
        public int RequestedPriceDecimalPlaces { get { return requestedPriceDecimalPlaces; } set { Set(ref requestedPriceDecimalPlaces, value); } }

        public decimal RequestedContingentStop { get { return requestedContingentStop; } set { Set(ref requestedContingentStop, value); } }
        public decimal RequestedContingentStopMinimum { get { return requestedContingentStopMinimum; } set { Set(ref requestedContingentStopMinimum, value); } }
        public decimal RequestedContingentStopMaximum { get { return requestedContingentStopMaximum; } set { Set(ref requestedContingentStopMaximum, value); } }
        public decimal RequestedContingentStopIncrement { get { return requestedContingentStopIncrement; } set { Set(ref requestedContingentStopIncrement, value); } }
        public int RequestedContingentStopDecimalPlaces { get { return requestedContingentStopDecimalPlaces; } set { Set(ref requestedContingentStopDecimalPlaces, value); } }

        public decimal RequestedContingentLimit { get { return requestedContingentLimit; } set { Set(ref requestedContingentLimit, value); } }
        public decimal RequestedContingentLimitMinimum { get { return requestedContingentLimitMinimum; } set { Set(ref requestedContingentLimitMinimum, value); } }
        public decimal RequestedContingentLimitMaximum { get { return requestedContingentLimitMaximum; } set { Set(ref requestedContingentLimitMaximum, value); } }
        public decimal RequestedContingentLimitIncrement { get { return requestedContingentLimitIncrement; } set { Set(ref requestedContingentLimitIncrement, value); } }
        public int RequestedContingentLimitDecimalPlaces { get { return requestedContingentLimitDecimalPlaces; } set { Set(ref requestedContingentLimitDecimalPlaces, value); } }

        public IList<PTListItem<ExpiryDisplay>> OptionsExpiriesCollection { get { return optionsExpiriesCollection; } set { Set(ref optionsExpiriesCollection, value); } }
        public int OptionsExpirySelectedIndex { get { return optionsExpirySelectedIndex; } set { Set(ref optionsExpirySelectedIndex, value); } }
        public bool OptionsExpiriesIsReadOnly { get { return optionsExpiriesIsReadOnly; } set { Set(ref optionsExpiriesIsReadOnly, value); } }
        public bool OptionsExpiriesIsEditable { get { return optionsExpiriesIsEditable; } set { Set(ref optionsExpiriesIsEditable, value); } }
        public Visibility OptionsDatePickerVisibility { get { return optionsDatePickerVisibility; } set { Set(ref optionsDatePickerVisibility, value); } }
        public string ExpiryText { get { return expiryText; } set { Set(ref expiryText, value); } }
        public string DatePickerText { get { return datePickerText; } set { Set(ref datePickerText, value); } }

        public bool IsBuyButtonEnabled { get { return isBuyButtonEnabled; } set { Set(ref isBuyButtonEnabled, value); } }
        public bool IsSellButtonEnabled { get { return isSellButtonEnabled; } set { Set(ref isSellButtonEnabled, value); } }

        public virtual void OnOrderTypeSelectionChanged() { }
        public virtual void OnOrderTypeExtSelectionChanged() { }
        public virtual void OnLotSizeChanged() { }
        public virtual void OnOptionsExpiriesSelectionChanged() { }
        public virtual void OnCallRadioButtonClick() { }
        public virtual void OnPutRadioButtonClick() { }
        public virtual void OnContingentExpanderExpanded() { }
        public virtual void OnContingentExpanderCollapsed() { }
        public virtual void OnStrikeValueChanged() { }
        public virtual void OnRequestedPriceChanged() { }
        public virtual void OnRequestedContingentStopChanged() { }
        public virtual void OnRequestedContingentLimitChanged() { }

        private void Set<T>(ref T field, T value, [CallerMemberName] string name = null)
        {
            if (!EqualityComparer<T>.Default.Equals(field, value))
            {
                field = value;
                PropertyChangedEventHandler handler = this.PropertyChanged;
                if (handler != null)
                {
                    handler(this, new PropertyChangedEventArgs(name));
                }
            }
        }
    }
}
