namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colours, fonts and header date format of the calendar.
    /// </summary>
    public class CalendarStyle : ColorFontStyle<CalendarColorProperties, CalendarFontProperties>
    {
        private static readonly CalendarStyle instance = new CalendarStyle();

        private string headerDateFormat;

        private CalendarStyle()
        {
        }

        public static CalendarStyle Instance
        {
            get { return instance; }
        }

        public string HeaderDateFormat
        {
            get { return this.headerDateFormat; }
            set
            {
                this.headerDateFormat = value;
                this.OnPropertyChanged("HeaderDateFormat");
            }
        }
    }
}
