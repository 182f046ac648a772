/*
 * Defines the color keys for the parts of a calendar: body, header bands, navigation buttons in
 * normal, hover and pressed states, days-of-week row, day buttons and the today border. One alias
 * name shares a value with an existing key. The alias adds no new value, so a switch cannot hold
 * separate case labels for both names. An enum-keyed dictionary also treats them as one key.
 */
namespace PTPresentation.ViewModels
{
    public enum CalendarColorProperties
    {
        /// <summary>
        /// Members take implicit values from 0 upward in declaration order, so BodyBorderColor is 0
        /// and TodayBorderColor is 58. Inserting or reordering members changes the values of every
        /// member after that point. This matters wherever the values are stored or compared as
        /// integers.
        /// </summary>
        BodyBorderColor,
        BodyBackgroundColor,
        HeaderBackgroundTextColor,
        HeaderOuterBorderColor,
        HeaderTopInnerBorderColor,
        HeaderTopMiddleInnerBorderColor,
        HeaderBottomMiddleInnerBorderColor,
        HeaderBottomInnerBorderColor,
        HeaderTopBackgroundColor,
        HeaderTopMiddleBackgroundColor,
        HeaderBottomMiddleBackgroundColor,
        HeaderBottomBackgroundColor,
        NavigationButtonBorderColor,
        NavigationButtonHoverTopOuterBorderColor,
        NavigationButtonHoverTopMiddleOuterBorderColor,
        NavigationButtonHoverBottomMiddleOuterBorderColor,
        NavigationButtonHoverBottomOuterBorderColor,
        NavigationButtonHoverTopInnerBorderColor,
        NavigationButtonHoverTopMiddleInnerBorderColor,
        NavigationButtonHoverBottomMiddleInnerBorderColor,
        NavigationButtonHoverBottomInnerBorderColor,
        NavigationButtonHoverTopBackgroundColor,
        NavigationButtonHoverTopMiddleBackgroundColor,
        NavigationButtonHoverBottomMiddleBackgroundColor,
        NavigationButtonHoverBottomBackgroundColor,
        NavigationButtonPressedTopOuterBorderColor,
        NavigationButtonPressedTopMiddleOuterBorderColor,
        NavigationButtonPressedBottomMiddleOuterBorderColor,
        NavigationButtonPressedBottomOuterBorderColor,
        NavigationButtonPressedInnerBorderColor,
        NavigationButtonPressedTopBackgroundColor,
        NavigationButtonPressedTopMiddleBackgroundColor,
        NavigationButtonPressedMiddleBackgroundColor,
        NavigationButtonPressedBottomMiddleBackgroundColor,
        NavigationButtonPressedBottomBackgroundColor,
        NavigationButtonForegroundIconColor,
        NavigationButtonBackgroundIconColor,
        NavigationButtonHoverForegroundIconColor,
        NavigationButtonHoverBackgroundIconColor,
        NavigationButtonPressedForegroundIconColor,
        NavigationButtonPressedBackgroundIconColor,
        DaysOfWeekOuterBorderColor,
        DaysOfWeekInnerBorderColor,
        DaysOfWeekBackgroundColor,
        DayButtonPressedOuterBorderColor,
        DayButtonPressedInnerBorderColor,
        DayButtonPressedTopBackgroundColor,
        DayButtonPressedTopMiddleBackgroundColor,
        DayButtonPressedBottomMiddleBackgroundColor,
        DayButtonPressedBottomBackgroundColor,
        DayButtonHighlightedOuterBorderColor,
        DayButtonHighlightedInnerBorderColor,
        DayButtonHighlightedTopBackgroundColor,
        DayButtonHighlightedBottomBackgroundColor,
        DayButtonSelectedOuterBorderColor,
        DayButtonSelectedInnerBorderColor,
        DayButtonSelectedTopBackgroundColor,
        DayButtonSelectedBottomBackgroundColor,
        /// <summary>
        /// TodayBorderColor is the last member with a value of its own. The alias after it reuses
        /// BodyBorderColor's value 0, so it does not extend the range. ToString on 0 may return
        /// either name.
        /// </summary>
        TodayBorderColor,
        // The names the program's style adapter uses for the same keys.
        BodyOuterBorderColor = BodyBorderColor
    }
}
