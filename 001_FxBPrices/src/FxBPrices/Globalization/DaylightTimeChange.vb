Imports System.Security.Permissions

Namespace FxBPrices.Globalization

    ''' <summary>
    ''' Rule for the Nth given weekday of a month at a set time of day.
    ''' </summary>
    <Serializable()> _
    Public Class DaylightTimeChange
        Private Const NUM_DAYS_IN_WEEK As Integer = 7

        Private _month As Integer
        Private _dayOfWeek As DayOfWeek
        Private _dayOfWeekIndex As Integer
        Private _timeOfDay As TimeSpan

        Private Sub New()
        End Sub


        Public Sub New(ByVal month As Integer, ByVal transitionDay As DayOfWeek, ByVal dayOfWeekIndex As Integer, ByVal timeOfDay As TimeSpan)
            If month < 1 OrElse month > 12 Then
                Throw New ArgumentOutOfRangeException("month", month, "Months range from 1 to 12")
            End If

            If transitionDay < DayOfWeek.Sunday OrElse transitionDay > DayOfWeek.Saturday Then
                Throw New ArgumentOutOfRangeException("dayOfWeek", transitionDay, "dayOfWeek ranges from DayOfWeek.Sunday to DayOfWeek.Saturday.")
            End If

            ' Index 4 means the last such weekday, as GetDate steps back when four weeks overshoot
            ' the month.
            If dayOfWeekIndex < 0 OrElse dayOfWeekIndex > 4 Then
                Throw New ArgumentOutOfRangeException("dayOfWeekIndex", dayOfWeekIndex, "The dayOfWeekIndex parameter ranges from 0 to 4.")
            End If

            ' Under one day, so adding it in GetDate keeps the computed date.
            If timeOfDay.Ticks < 0 OrElse timeOfDay.Ticks >= TimeSpan.TicksPerDay Then
                Throw New ArgumentOutOfRangeException("timeOfDay", timeOfDay, "TimeOfDay must be at least zero and less than one day.")
            End If

            _month = month
            _dayOfWeek = transitionDay
            _dayOfWeekIndex = dayOfWeekIndex
            _timeOfDay = timeOfDay
        End Sub

        ' Given a year, this function computes the time that this DaylightTimeChange occurs.
        Public Overridable Function GetDate(ByVal year As Integer) As Date
            Dim tod As New DateTime()
            If year < 1 Then
                Throw New ArgumentOutOfRangeException("year")
            End If

            If year > DateTime.MaxValue.Year Then
                Throw New ArgumentOutOfRangeException("year")
            End If

            ' Start at the first day of the month.
            tod = New DateTime(year, _month, 1)

            ' DayOfWeek runs from Sunday = 0 to Saturday = 6. If the 1st is a Wednesday and the
            ' rule wants Sunday, 7 - 3 = 4 days lands on the 5th.
            If tod.DayOfWeek > _dayOfWeek Then
                ' If the month's day of week is > the transition's day of week,
                ' then we're looking at the next week for the transition day of week
                tod = tod.AddDays(NUM_DAYS_IN_WEEK - (tod.DayOfWeek - _dayOfWeek))
            ElseIf tod.DayOfWeek < _dayOfWeek Then
                ' otherwise we just need to offset by the correct number of days to get the transition's
                ' day of week in the given month.
                tod = tod.AddDays(_dayOfWeek - tod.DayOfWeek)
            End If

            ' Move forward by the number of weeks given by the week index.
            tod = tod.AddDays(NUM_DAYS_IN_WEEK * _dayOfWeekIndex)

            ' Step back a week at a time while the date lies outside the month.
            While tod.Month <> _month
                ' Runs at most once: the first match falls by day 7, so adding 28 days reaches at
                ' most day 35.
                tod = tod.AddDays(-1 * NUM_DAYS_IN_WEEK)
            End While

            ' Finally, add the time of day to the Date object
            tod = tod.Add(_timeOfDay)
            Return tod
        End Function
    End Class
End Namespace
