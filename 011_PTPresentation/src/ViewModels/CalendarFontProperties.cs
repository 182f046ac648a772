namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Font keys for the calendar body, header and week-day names.
    /// </summary>
    public enum CalendarFontProperties
    {
        BodyFont,
        HeaderFont,
        WeekNameFont,
        // The names the program's style adapter uses for the same keys.
        DayFont = WeekNameFont,
        MainFont = BodyFont
    }
}
