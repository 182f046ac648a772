Imports System.Globalization
Imports System.Threading
Imports ProTrader.Utilities
Imports Xunit

''' <summary>
''' Numbers and dates are read and written in the invariant form whatever the user's culture, and
''' text that is no number is refused.
''' </summary>
Public Class ConversionTests

    <Fact>
    Public Sub NumbersAndDatesUseTheInvariantFormUnderAnyCulture()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")

            Assert.Equal(1234.5, Conversion.StrToDouble("1,234.5"))
            Assert.Equal(-0.00025, Conversion.StrToDouble("-2.5E-4"))
            Assert.Equal(-42, Conversion.StrToInt("-42"))
            Assert.Equal("2024-03-05 14:07:09", Conversion.DateTimeToStr(New Date(2024, 3, 5, 14, 7, 9)))
            Assert.Equal("05-Mar-24 14:07", Conversion.DateTimeToStr(New Date(2024, 3, 5, 14, 7, 9), Conversion.DateTimeShortStrFormat(False)))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub TextThatIsNoNumberIsRefused()
        Assert.Throws(Of FormatException)(Function() Conversion.StrToDouble("12abc"))
        Assert.Throws(Of FormatException)(Function() Conversion.StrToDouble(""))
        Assert.Throws(Of FormatException)(Function() Conversion.StrToInt("1.5"))
    End Sub

    <Fact>
    Public Sub CompareDatesLooksAtTheDayOnly()
        Assert.Equal(0, Conversion.CompareDates(New Date(2024, 3, 5, 23, 59, 0), New Date(2024, 3, 5, 0, 1, 0)))
        Assert.True(Conversion.CompareDates(New Date(2024, 3, 4, 23, 59, 0), New Date(2024, 3, 5, 0, 1, 0)) < 0)
        Assert.True(Conversion.CompareDates(New Date(2024, 3, 6), New Date(2024, 3, 5, 23, 0, 0)) > 0)
    End Sub

End Class
