// Stand-in for Telerik UI for WPF's RadDateTimePicker and RadDatePicker (not served by any
// registry): WPF's DatePicker, raising ParseDateTimeValue once a typed or picked date is taken.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]

namespace Telerik.Windows.Controls
{
    public class RadDateTimePicker : DatePicker
    {
        public event RoutedEventHandler ParseDateTimeValue;

        protected override void OnSelectedDateChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectedDateChanged(e);
            if (this.SelectedDate.HasValue && this.ParseDateTimeValue != null)
            {
                this.ParseDateTimeValue(this, e);
            }
        }
    }

    public class RadDatePicker : RadDateTimePicker
    {
    }
}
