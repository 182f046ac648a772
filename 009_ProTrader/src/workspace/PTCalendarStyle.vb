Namespace workspace
    ''' <summary>
    ''' Colours and fonts of the calendar that drops down from the date pickers of the WPF views.
    ''' Initialize gives a default to each value a loaded file left out; Reset to all of them.
    ''' </summary>
    Public Class PTCalendarStyle
        Implements IPTStyle

        ''' <summary>The .NET date format of the month shown in the header.</summary>
        Public headerDateFormat As String
        Public bodyBorderColor As PTXmlColor
        Public bodyBackgroundColor As PTXmlColor
        Public headerOuterBorderColor As PTXmlColor
        Public headerTopInnerBorderColor As PTXmlColor
        Public headerTopMiddleInnerBorderColor As PTXmlColor
        Public headerBottomMiddleInnerBorderColor As PTXmlColor
        Public headerBottomInnerBorderColor As PTXmlColor
        Public headerTopBackgroundColor As PTXmlColor
        Public headerTopMiddleBackgroundColor As PTXmlColor
        Public headerBottomMiddleBackgroundColor As PTXmlColor
        Public headerBottomBackgroundColor As PTXmlColor
        Public headerBackgroundTextColor As PTXmlColor
        Public navigationButtonBorderColor As PTXmlColor
        Public navigationButtonHoverTopOuterBorderColor As PTXmlColor
        Public navigationButtonHoverTopMiddleOuterBorderColor As PTXmlColor
        Public navigationButtonHoverBottomMiddleOuterBorderColor As PTXmlColor
        Public navigationButtonHoverBottomOuterBorderColor As PTXmlColor
        Public navigationButtonHoverTopInnerBorderColor As PTXmlColor
        Public navigationButtonHoverTopMiddleInnerBorderColor As PTXmlColor
        Public navigationButtonHoverBottomMiddleInnerBorderColor As PTXmlColor
        Public navigationButtonHoverBottomInnerBorderColor As PTXmlColor
        Public navigationButtonHoverTopBackgroundColor As PTXmlColor
        Public navigationButtonHoverTopMiddleBackgroundColor As PTXmlColor
        Public navigationButtonHoverBottomMiddleBackgroundColor As PTXmlColor
        Public navigationButtonHoverBottomBackgroundColor As PTXmlColor
        Public navigationButtonPressedTopOuterBorderColor As PTXmlColor
        Public navigationButtonPressedTopMiddleOuterBorderColor As PTXmlColor
        Public navigationButtonPressedBottomMiddleOuterBorderColor As PTXmlColor
        Public navigationButtonPressedBottomOuterBorderColor As PTXmlColor
        Public navigationButtonPressedInnerBorderColor As PTXmlColor
        Public navigationButtonPressedTopBackgroundColor As PTXmlColor
        Public navigationButtonPressedTopMiddleBackgroundColor As PTXmlColor
        Public navigationButtonPressedMiddleBackgroundColor As PTXmlColor
        Public navigationButtonPressedBottomMiddleBackgroundColor As PTXmlColor
        Public navigationButtonPressedBottomBackgroundColor As PTXmlColor
        Public navigationButtonForegroundIconColor As PTXmlColor
        Public navigationButtonBackgroundIconColor As PTXmlColor
        Public navigationButtonHoverForegroundIconColor As PTXmlColor
        Public navigationButtonHoverBackgroundIconColor As PTXmlColor
        Public navigationButtonPressedForegroundIconColor As PTXmlColor
        Public navigationButtonPressedBackgroundIconColor As PTXmlColor
        Public daysOfWeekBackgroundColor As PTXmlColor
        Public daysOfWeekOuterBorderColor As PTXmlColor
        Public daysOfWeekInnerBorderColor As PTXmlColor
        Public dayButtonPressedOuterBorderColor As PTXmlColor
        Public dayButtonPressedInnerBorderColor As PTXmlColor
        Public dayButtonPressedTopBackgroundColor As PTXmlColor
        Public dayButtonPressedTopMiddleBackgroundColor As PTXmlColor
        Public dayButtonPressedBottomMiddleBackgroundColor As PTXmlColor
        Public dayButtonPressedBottomBackgroundColor As PTXmlColor
        Public dayButtonHighlightedOuterBorderColor As PTXmlColor
        Public dayButtonHighlightedInnerBorderColor As PTXmlColor
        Public dayButtonHighlightedTopBackgroundColor As PTXmlColor
        Public dayButtonHighlightedBottomBackgroundColor As PTXmlColor
        Public dayButtonSelectedOuterBorderColor As PTXmlColor
        Public dayButtonSelectedInnerBorderColor As PTXmlColor
        Public dayButtonSelectedTopBackgroundColor As PTXmlColor
        Public dayButtonSelectedBottomBackgroundColor As PTXmlColor
        Public todayBorderColor As PTXmlColor
        Public bodyFont As PTXmlFont
        Public headerFont As PTXmlFont
        Public weekNameFont As PTXmlFont

        Public Sub Initialize() Implements IPTStyle.Initialize
            SetDefaults(False)
        End Sub

        Public Sub Reset() Implements IPTStyle.Reset
            SetDefaults(True)
        End Sub

        Private Sub SetDefaults(ByVal all As Boolean)
            If all OrElse headerDateFormat Is Nothing Then headerDateFormat = "MMMM yyyy"
            PTXmlColor.SetDefault(bodyBorderColor, Color.FromArgb(160, 160, 160), all)
            PTXmlColor.SetDefault(bodyBackgroundColor, Color.White, all)
            PTXmlColor.SetDefault(headerOuterBorderColor, Color.FromArgb(110, 130, 160), all)
            PTXmlColor.SetDefault(headerTopInnerBorderColor, Color.FromArgb(245, 248, 252), all)
            PTXmlColor.SetDefault(headerTopMiddleInnerBorderColor, Color.FromArgb(235, 241, 249), all)
            PTXmlColor.SetDefault(headerBottomMiddleInnerBorderColor, Color.FromArgb(220, 230, 244), all)
            PTXmlColor.SetDefault(headerBottomInnerBorderColor, Color.FromArgb(210, 222, 240), all)
            PTXmlColor.SetDefault(headerTopBackgroundColor, Color.FromArgb(227, 235, 245), all)
            PTXmlColor.SetDefault(headerTopMiddleBackgroundColor, Color.FromArgb(218, 228, 242), all)
            PTXmlColor.SetDefault(headerBottomMiddleBackgroundColor, Color.FromArgb(200, 215, 235), all)
            PTXmlColor.SetDefault(headerBottomBackgroundColor, Color.FromArgb(190, 207, 230), all)
            PTXmlColor.SetDefault(headerBackgroundTextColor, Color.FromArgb(21, 66, 139), all)
            PTXmlColor.SetDefault(navigationButtonBorderColor, Color.FromArgb(110, 130, 160), all)
            PTXmlColor.SetDefault(navigationButtonHoverTopOuterBorderColor, Color.FromArgb(255, 183, 0), all)
            PTXmlColor.SetDefault(navigationButtonHoverTopMiddleOuterBorderColor, Color.FromArgb(255, 183, 0), all)
            PTXmlColor.SetDefault(navigationButtonHoverBottomMiddleOuterBorderColor, Color.FromArgb(255, 183, 0), all)
            PTXmlColor.SetDefault(navigationButtonHoverBottomOuterBorderColor, Color.FromArgb(255, 183, 0), all)
            PTXmlColor.SetDefault(navigationButtonHoverTopInnerBorderColor, Color.FromArgb(255, 244, 209), all)
            PTXmlColor.SetDefault(navigationButtonHoverTopMiddleInnerBorderColor, Color.FromArgb(255, 244, 209), all)
            PTXmlColor.SetDefault(navigationButtonHoverBottomMiddleInnerBorderColor, Color.FromArgb(255, 244, 209), all)
            PTXmlColor.SetDefault(navigationButtonHoverBottomInnerBorderColor, Color.FromArgb(255, 244, 209), all)
            PTXmlColor.SetDefault(navigationButtonHoverTopBackgroundColor, Color.FromArgb(255, 248, 225), all)
            PTXmlColor.SetDefault(navigationButtonHoverTopMiddleBackgroundColor, Color.FromArgb(255, 232, 166), all)
            PTXmlColor.SetDefault(navigationButtonHoverBottomMiddleBackgroundColor, Color.FromArgb(255, 215, 103), all)
            PTXmlColor.SetDefault(navigationButtonHoverBottomBackgroundColor, Color.FromArgb(255, 230, 159), all)
            PTXmlColor.SetDefault(navigationButtonPressedTopOuterBorderColor, Color.FromArgb(194, 118, 43), all)
            PTXmlColor.SetDefault(navigationButtonPressedTopMiddleOuterBorderColor, Color.FromArgb(194, 118, 43), all)
            PTXmlColor.SetDefault(navigationButtonPressedBottomMiddleOuterBorderColor, Color.FromArgb(194, 118, 43), all)
            PTXmlColor.SetDefault(navigationButtonPressedBottomOuterBorderColor, Color.FromArgb(194, 118, 43), all)
            PTXmlColor.SetDefault(navigationButtonPressedInnerBorderColor, Color.FromArgb(255, 226, 169), all)
            PTXmlColor.SetDefault(navigationButtonPressedTopBackgroundColor, Color.FromArgb(255, 206, 121), all)
            PTXmlColor.SetDefault(navigationButtonPressedTopMiddleBackgroundColor, Color.FromArgb(255, 175, 70), all)
            PTXmlColor.SetDefault(navigationButtonPressedMiddleBackgroundColor, Color.FromArgb(255, 163, 64), all)
            PTXmlColor.SetDefault(navigationButtonPressedBottomMiddleBackgroundColor, Color.FromArgb(255, 175, 70), all)
            PTXmlColor.SetDefault(navigationButtonPressedBottomBackgroundColor, Color.FromArgb(255, 200, 120), all)
            PTXmlColor.SetDefault(navigationButtonForegroundIconColor, Color.FromArgb(21, 66, 139), all)
            PTXmlColor.SetDefault(navigationButtonBackgroundIconColor, Color.White, all)
            PTXmlColor.SetDefault(navigationButtonHoverForegroundIconColor, Color.Black, all)
            PTXmlColor.SetDefault(navigationButtonHoverBackgroundIconColor, Color.White, all)
            PTXmlColor.SetDefault(navigationButtonPressedForegroundIconColor, Color.Black, all)
            PTXmlColor.SetDefault(navigationButtonPressedBackgroundIconColor, Color.White, all)
            PTXmlColor.SetDefault(daysOfWeekBackgroundColor, Color.FromArgb(240, 244, 250), all)
            PTXmlColor.SetDefault(daysOfWeekOuterBorderColor, Color.FromArgb(200, 210, 225), all)
            PTXmlColor.SetDefault(daysOfWeekInnerBorderColor, Color.White, all)
            PTXmlColor.SetDefault(dayButtonPressedOuterBorderColor, Color.FromArgb(194, 118, 43), all)
            PTXmlColor.SetDefault(dayButtonPressedInnerBorderColor, Color.FromArgb(255, 226, 169), all)
            PTXmlColor.SetDefault(dayButtonPressedTopBackgroundColor, Color.FromArgb(255, 206, 121), all)
            PTXmlColor.SetDefault(dayButtonPressedTopMiddleBackgroundColor, Color.FromArgb(255, 175, 70), all)
            PTXmlColor.SetDefault(dayButtonPressedBottomMiddleBackgroundColor, Color.FromArgb(255, 163, 64), all)
            PTXmlColor.SetDefault(dayButtonPressedBottomBackgroundColor, Color.FromArgb(255, 200, 120), all)
            PTXmlColor.SetDefault(dayButtonHighlightedOuterBorderColor, Color.FromArgb(255, 183, 0), all)
            PTXmlColor.SetDefault(dayButtonHighlightedInnerBorderColor, Color.FromArgb(255, 244, 209), all)
            PTXmlColor.SetDefault(dayButtonHighlightedTopBackgroundColor, Color.FromArgb(255, 248, 225), all)
            PTXmlColor.SetDefault(dayButtonHighlightedBottomBackgroundColor, Color.FromArgb(255, 232, 166), all)
            PTXmlColor.SetDefault(dayButtonSelectedOuterBorderColor, Color.FromArgb(51, 153, 255), all)
            PTXmlColor.SetDefault(dayButtonSelectedInnerBorderColor, Color.FromArgb(220, 235, 255), all)
            PTXmlColor.SetDefault(dayButtonSelectedTopBackgroundColor, Color.FromArgb(204, 228, 255), all)
            PTXmlColor.SetDefault(dayButtonSelectedBottomBackgroundColor, Color.FromArgb(160, 200, 245), all)
            PTXmlColor.SetDefault(todayBorderColor, Color.OrangeRed, all)
            SetDefault(bodyFont, New Font("Arial", 9, FontStyle.Regular), Color.Black, all)
            SetDefault(headerFont, New Font("Arial", 9, FontStyle.Bold), Color.FromArgb(21, 66, 139), all)
            SetDefault(weekNameFont, New Font("Arial", 8.25, FontStyle.Regular), Color.FromArgb(80, 80, 80), all)
        End Sub

        Private Shared Sub SetDefault(ByRef target As PTXmlFont, ByVal font As Font, ByVal foreColor As Color, ByVal all As Boolean)
            If target Is Nothing Then target = New PTXmlFont()
            If all OrElse target.fontFamily Is Nothing Then target.SetFrom(font)
            PTXmlColor.SetDefault(target.foreColor, foreColor, all)
        End Sub
    End Class
End Namespace
