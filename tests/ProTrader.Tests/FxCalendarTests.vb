Imports Xunit

''' <summary>
''' CFXCalendar with the holidays of the shipped FXCMD.fx: spot dates, tenor expiries and the
''' 17:00 New York roll.
''' </summary>
Public Class FxCalendarTests

    <Theory>
    <InlineData("EUR", "USD", "2025-03-07", "2025-03-11")>
    <InlineData("USD", "CAD", "2025-03-07", "2025-03-10")>
    <InlineData("EUR", "USD", "2025-12-23", "2025-12-29")>
    <InlineData("USD", "CAD", "2025-06-30", "2025-07-02")>
    Public Sub Spot_date_is_T_plus_2_or_T_plus_1_and_skips_weekends_and_holidays(ccy1 As String, ccy2 As String, trade As String, spot As String)
        Assert.Equal(Date.Parse(spot), Calendar.SpotDate(ccy1, ccy2, Date.Parse(trade)))
    End Sub

    <Theory>
    <InlineData("2025-03-04 15:00", "ON", "2025-03-04")>
    <InlineData("2025-03-04 15:00", "TN", "2025-03-06")>
    <InlineData("2025-03-04 15:00", "1W", "2025-03-11")>
    <InlineData("2025-03-04 15:00", "1M", "2025-04-03")>
    <InlineData("2025-03-04 15:00", "1Y", "2026-03-04")>
    <InlineData("2025-03-04 23:00", "1W", "2025-03-12")>
    <InlineData("2025-02-26 15:00", "1M", "2025-03-27")>
    Public Sub Tenor_expiries_follow_the_spot_and_end_of_month_rules(today As String, tenor As String, expiry As String)
        Assert.Equal(Date.Parse(expiry), Calendar.ExpiryDate(Date.Parse(today), tenor, "EUR", "USD"))
    End Sub

    ''' <summary>USD/CAD settles T+1 and CAD/USD T+2, so asked one after the other their spot-next differs.</summary>
    <Fact>
    Public Sub A_tenor_of_a_pair_and_of_the_reversed_pair_expire_by_their_own_spot()
        Assert.Equal(New Date(2025, 3, 6), Calendar.ExpiryDate(New Date(2025, 3, 4, 15, 0, 0), "SPO", "USD", "CAD"))
        Assert.Equal(New Date(2025, 3, 7), Calendar.ExpiryDate(New Date(2025, 3, 4, 15, 0, 0), "SPO", "CAD", "USD"))
    End Sub

    <Fact>
    Public Sub The_roll_is_at_17_00_New_York()
        Assert.Equal(New Date(2025, 3, 7, 22, 0, 0), Calendar.RollTimeUTC(New Date(2025, 3, 7, 9, 0, 0), "EUR", "USD", False))
        Assert.Equal(New Date(2025, 3, 10, 21, 0, 0), Calendar.RollTimeUTC(New Date(2025, 3, 10, 9, 0, 0), "EUR", "USD", False))
        Assert.Equal(New Date(2025, 3, 10), Calendar.CurrentCalendarDay(New Date(2025, 3, 10, 21, 0, 0), "EUR", "USD", False))
        Assert.Equal(New Date(2025, 3, 11), Calendar.CurrentCalendarDay(New Date(2025, 3, 10, 21, 1, 0), "EUR", "USD", False))
        Assert.Equal(New Version(1, 0), Calendar.FXDays.Version)
    End Sub

End Class
