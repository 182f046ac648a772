' Computes FX calendar quantities for a currency pair. These are the current trading day after the
' daily roll, spot and delivery dates, expiry dates from tenor strings such as ON, TN, SPO, 2W or
' 3M, and day counts and volatility weights up to an expiry. Per-currency CFXDay records from a
' CFXDays instance decide which dates are good business days and how much volatility weight each
' day carries. Results are memoized in two per-day dictionaries under one lock, and both are
' emptied when CFXDays raises DaysReloaded or the calendar is disposed. Tenor-based queries first
' resolve the expiry date, then go through the date-based cache.
Imports System.Runtime.Serialization
Imports FxBPrices.Globalization

Namespace FxBPrices
Public Class CFXCalendar
    Implements IDisposable
    Implements FxBPricesInterfaces.IFXCalendar

    ''' <summary>
    ''' Source of the per-currency day records; its DaysReloaded event empties both caches, because
    ''' every cached date, count and weight was derived from these records.
    ''' </summary>
    Private WithEvents m_days As CFXDays
    ''' <summary>
    ''' Day-count records, keyed first by the USD-rolled calendar day and then by expiry and
    ''' currency pair; entries for earlier days stay until a reload or Dispose clears them.
    ''' </summary>
    Private m_dteCaches As Dictionary(Of Date, Dictionary(Of ExpiryKey, dteDayCache))
    ''' <summary>
    ''' Tenor-resolved expiry dates, keyed first by the rolled calendar day and then by tenor and
    ''' ordered currency pair.
    ''' </summary>
    Private m_expiryCaches As Dictionary(Of Date, Dictionary(Of TenorKey, Date))
    ''' <summary>
    ''' Guards both dictionaries; tenor lookups take it again inside ExpiryDate and DteCache, which
    ''' SyncLock permits on the same thread because Monitor locks are re-entrant.
    ''' </summary>
    Private m_lock As Object
    Private m_disposed As Boolean

    Public ReadOnly Property FXDays As CFXDays
        Get
            Return m_days
        End Get
    End Property

    Sub New()
        Me.New(False)
    End Sub
    Sub New(ByVal ThrowExceptions As Boolean)
        Me.New(ThrowExceptions, "")
    End Sub
    ''' <summary>
    ''' Both shorter constructors delegate here; the exception flag and the folder are only passed
    ''' on to CFXDays, and the caches start empty.
    ''' </summary>
    Sub New(ByVal ThrowExceptions As Boolean, ByVal FxDayFilesFolder As String)
        m_dteCaches = New Dictionary(Of Date, Dictionary(Of ExpiryKey, dteDayCache))

        m_expiryCaches = New Dictionary(Of Date, Dictionary(Of TenorKey, Date))

        m_lock = New Object
        m_disposed = False
        m_days = New CFXDays(ThrowExceptions, FxDayFilesFolder)
    End Sub

    Default Public ReadOnly Property DteCache(todayUTC As Date, ExpirationDate As Date, ccy1 As String, ccy2 As String) As dteDayCache
        Get
            Return DteCache(todayUTC, ExpirationDate, ccy1, ccy2, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Today is normalized to the USD-rolled calendar day and the expiry loses its time, so a call
    ''' after the New York roll counts toward the next day: at 23:00 UTC in winter, with the roll at
    ''' 22:00 UTC, the cache day is tomorrow. A miss computes and stores a new record; a hit only
    ''' appends a new tenor label, so one record can serve several tenors that land on the same
    ''' expiry.
    ''' </summary>
    Default Public ReadOnly Property DteCache(todayUTC As Date, ExpirationDate As Date, ccy1 As String, ccy2 As String, ByVal TenorReference As String) As dteDayCache
        Get
            Dim key As ExpiryKey
            Dim lockObject As Object
            Dim result As dteDayCache = Nothing
            Dim todayCalendarDayUTC As Date = CurrentCalendarDay(todayUTC, ccy1, ccy2, True)
            todayUTC = todayCalendarDayUTC.Date : ExpirationDate = ExpirationDate.Date
            key = New ExpiryKey(ExpirationDate, ccy1, ccy2)
            lockObject = m_lock

            SyncLock lockObject
                Dim dayCache As Dictionary(Of ExpiryKey, dteDayCache) = Nothing : Dim isNewDay As Boolean = False
                If m_dteCaches.TryGetValue(todayUTC, dayCache) = False Then
                    dayCache = New Dictionary(Of ExpiryKey, dteDayCache) : m_dteCaches(todayUTC) = dayCache : isNewDay = True
                End If
                ' isNewDay skips probing a dictionary that was just created empty; in both
                ' branches a missing key leads to ComputeDTE.
                If isNewDay OrElse dayCache.TryGetValue(key, result) = False Then
                    result = ComputeDTE(todayUTC, ccy1, ccy2, key, TenorReference) : dayCache(key) = result
                ElseIf String.IsNullOrEmpty(TenorReference) = False AndAlso result.tenors.Contains(TenorReference) = False Then
                    result.tenors.Add(TenorReference)
                End If
            End SyncLock

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Resolves the tenor to a date through ExpiryDate and passes the tenor as the record's label;
    ''' both calls take m_lock again inside this lock.
    ''' </summary>
    Default Public ReadOnly Property DteCache(todayUTC As Date, Tenor As String, ccy1 As String, ccy2 As String) As dteDayCache
        Get
            SyncLock m_lock
                Return DteCache(todayUTC, ExpiryDate(todayUTC, Tenor, ccy1, ccy2), ccy1, ccy2, Tenor)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' calendarDays is clamped so that an expiry before today gives 0 rather than a negative count.
    ''' </summary>
    Private Function ComputeDTE(todayUTC As Date, ccy1 As String, ccy2 As String, ByRef key As ExpiryKey, ByVal TenorReference As String) As dteDayCache
        Dim calendarDays As Integer = Math.Max(0, CInt(DateDiff(DateInterval.Day, todayUTC, key.Expiry)))
        Dim daysInYear As Integer
        Dim businessDays As Integer
        Dim volWeight As Double

        ' Length of the year starting today: 366 when that span contains a 29 February, otherwise
        ' 365.
        daysInYear = CInt(DateDiff(DateInterval.Day, todayUTC, todayUTC.AddYears(1)))
        businessDays = 0 : volWeight = 0.0#
        ' Counting starts the day after today, so today never adds a business day or weight while
        ' the expiry day does. Example: today a Friday and expiry the next Monday gives
        ' calendarDays 3, and the loop visits Saturday, Sunday and Monday; business is 1 if only
        ' Monday is good.
        todayUTC = todayUTC.AddDays(1)

        Do While key.Expiry >= todayUTC
            If IsGoodDate(todayUTC, ccy1, ccy2, HolidayRule.noRule) Then businessDays += 1
            volWeight += DayVolWeight(todayUTC, ccy1, ccy2)
            todayUTC = todayUTC.AddDays(1)
        Loop

        Return New dteDayCache(TenorReference, calendarDays, businessDays, volWeight, daysInYear, key)
    End Function

    ''' <summary>
    ''' Rolls the input to its USD calendar day, then tests it with the ignore-USD rule against the
    ''' codes that NonDeliverableCurrency returns for the pair.
    ''' </summary>
    Friend Function IsValidExpiryDate(expiryUTC As Date, ccy1 As String, ccy2 As String) As Boolean
        ' Read notes from FxBPricesInterfaces
        Dim currency1 As String
        Dim currency2 As String
        Dim expiryDay As Date

        expiryDay = CurrentCalendarDay(expiryUTC, ccy1, ccy2, True)
        currency1 = NonDeliverableCurrency(ccy1)
        currency2 = NonDeliverableCurrency(ccy2)
        Return IsGoodDate(expiryDay, currency1, currency2, HolidayRule.explicitlyIgnoreUSDHolidays)
    End Function

    Function IsValidExpiryDay(expiryUTC As Date, ccy1 As String, ccy2 As String) As Boolean Implements FxBPricesInterfaces.IFXCalendar.IsValidExpiryDay
        Return IsValidExpiryDate(expiryUTC, ccy1, ccy2)
    End Function

    Private Function NonDeliverableCurrency(ByVal ccy As String) As String
        Return ""
    End Function

    ''' <summary>
    ''' Selects how IsGoodDate treats USD: noRule checks only the pair's own days, while the other
    ''' two values drop or add a USD check as IsGoodDate shows.
    ''' </summary>
    Private Enum HolidayRule
        noRule = 0
        explicitlyIgnoreUSDHolidays
        checkUSDHolidaysToo
    End Enum

    ''' <summary>
    ''' Resolves a tenor to an expiry date. Today is first moved past the USD roll and stripped of
    ''' its time, and the result is cached per day and TenorKey, so repeated calls on the same
    ''' trading day with the same tenor skip the date arithmetic.
    ''' </summary>
    Function ExpiryDate(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Date Implements FxBPricesInterfaces.IFXCalendar.ExpiryDate
        ' Read notes from FxBPricesInterfaces
        Dim todayCache As Dictionary(Of TenorKey, Date)
        Dim isNewDay As Boolean
        Dim key As TenorKey
        Dim unit As String
        Dim number As Integer
        Dim deliveryDate As Date
        Dim deliveryMonth As Integer
        Dim lastSpotDay As Date

        Dim result As Date = Date.MinValue

        SyncLock m_lock

            ' The USD roll time is always used here, whatever the pair, so the cache day matches
            ' the one DteCache uses.
            Dim rollTime As Date = RollTimeUTC(todayUTC, ccy1, ccy2, True)
            If todayUTC > rollTime Then todayUTC = todayUTC.AddDays(1)
            todayUTC = New Date(todayUTC.Year, todayUTC.Month, todayUTC.Day)
            todayCache = Nothing

            isNewDay = False
            If m_expiryCaches.TryGetValue(todayUTC, todayCache) = False Then
                todayCache = New Dictionary(Of TenorKey, Date)
                isNewDay = True
            End If
            key = New TenorKey(tenor, ccy1, ccy2)
            If isNewDay = True Then
                m_expiryCaches(todayUTC) = todayCache
            End If

            If todayCache.TryGetValue(key, result) = False Then
                ' Upper-casing makes "3m" and "3M" take the same branch; unit is the last
                ' character, so it is also 'N' or 'O' for the named tenors.
                tenor = tenor.ToUpper : unit = Right(tenor, 1)
                If tenor = "ON" Then
                    ' Overnight expires on the first good day from today on, ignoring USD holidays
                    ' for a USD first currency or an HKD second one.
                    result = NextGoodDate(todayUTC, ccy1, ccy2, HolidayRule.explicitlyIgnoreUSDHolidays)
                ElseIf tenor = "TN" Then
                    ' Tom-next takes two good-day steps: the first good day from tomorrow on, then
                    ' the next good day after that one.
                    result = NextGoodDate(todayUTC.AddDays(1), ccy1, ccy2, HolidayRule.explicitlyIgnoreUSDHolidays)
                    result = NextGoodDate(result.AddDays(1), ccy1, ccy2, HolidayRule.explicitlyIgnoreUSDHolidays)
                ElseIf tenor = "SPO" Then
                    ' Spot-next is the first good day after the spot date, using only the pair's
                    ' own calendars.
                    Dim spot As Date = SpotDate(ccy1, ccy2, todayUTC)
                    result = NextGoodDate(spot.AddDays(1), ccy1, ccy2, HolidayRule.noRule)
                Else
                    ' Everything before the unit must parse as an integer; "XYZ", or an empty
                    ' tenor whose Left length is -1, falls to 0 and reaches the unrecognized-tenor
                    ' exception.
                    Try
                        number = CInt(Left(tenor, Len(tenor) - 1))
                    Catch ex As Exception
                        number = 0
                    End Try

                    ' Day and week tenors count calendar days from today (2W is 14 days) and then
                    ' roll forward to a good date.
                    If number > 0 And (unit = "D" Or unit = "W") Then
                        If unit = "W" Then number = number * 7
                        result = todayUTC.AddDays(number)
                        result = NextGoodDate(result, NonDeliverableCurrency(ccy1), NonDeliverableCurrency(ccy2), HolidayRule.explicitlyIgnoreUSDHolidays)
                    ElseIf number > 0 And (unit = "M" Or unit = "Y") Then
                        ' Month and year tenors count months from the spot date (1Y is 12 months);
                        ' AddMonths keeps the day or clamps it, so the 31st plus one month can
                        ' become the 30th.
                        If unit = "Y" Then number = number * 12
                        result = SpotDate(ccy1, ccy2, todayUTC)
                        deliveryDate = result.AddMonths(number)
                        deliveryMonth = deliveryDate.Month
                        ' Last good day, with USD holidays included, of the month that contains
                        ' today, found by walking backward from the month's final day.
                        lastSpotDay = NextGoodDate(New Date(todayUTC.Year, todayUTC.Month, Date.DaysInMonth(todayUTC.Year, todayUTC.Month)), ccy1, ccy2, HolidayRule.checkUSDHolidaysToo, -1)
                        ' When spot is not that month-end day, the delivery rolls forward to a
                        ' good day. Example: a spot on the 15th gives the 15th next month, or
                        ' Monday the 17th if that is a Saturday.
                        If result <> lastSpotDay Then
                            deliveryDate = NextGoodDate(deliveryDate, ccy1, ccy2, HolidayRule.checkUSDHolidaysToo)
                            ' When rolling forward leaves the target month, delivery becomes the
                            ' last good day of that month instead; if the 30th of a 30-day month
                            ' is a Saturday, that is the 29th.
                            If deliveryDate.Month <> deliveryMonth Then
                                deliveryDate = result.AddMonths(number)
                                deliveryDate = New Date(deliveryDate.Year, deliveryDate.Month, Date.DaysInMonth(deliveryDate.Year, deliveryDate.Month))
                                deliveryDate = NextGoodDate(deliveryDate, ccy1, ccy2, HolidayRule.checkUSDHolidaysToo, -1)
                            End If
                        Else
                            ' A spot on the month's last good day keeps deliveries on the last
                            ' good day of the target month.
                            deliveryDate = New Date(deliveryDate.Year, deliveryDate.Month, Date.DaysInMonth(deliveryDate.Year, deliveryDate.Month))
                            deliveryDate = NextGoodDate(deliveryDate, ccy1, ccy2, HolidayRule.checkUSDHolidaysToo, -1)
                        End If
                        ' The expiry is then worked back from the delivery date, so its spot does
                        ' not pass that date.
                        result = ExpiryFromDelivery(ccy1, ccy2, deliveryDate)
                    Else
                        ' Reached for zero or negative numbers and for units other than D, W, M or
                        ' Y; nothing is cached for these calls.
                        Throw New Exception("Tenor " & tenor & " not recognized")
                    End If
                End If
                todayCache(key) = result
            End If
        End SyncLock

        Return result
    End Function

    ''' <summary>
    ''' Steps back one good day at a time, ignoring USD holidays, until the candidate's spot date is
    ''' on or before the delivery date. Example: a Wednesday delivery on a 2-day pair with no
    ''' holidays tries Tuesday (spot Thursday, too late) and then stops on Monday (spot Wednesday).
    ''' The 1 January of the candidate's year ends the search.
    ''' </summary>
    Private Function ExpiryFromDelivery(ByVal ccy1 As String, ccy2 As String, ByVal valueDte As Date) As Date
        Dim expiry As Date = valueDte

        Do
            expiry = NextGoodDate(expiry.AddDays(-1), ccy1, ccy2, HolidayRule.explicitlyIgnoreUSDHolidays, -1)
        Loop Until SpotDate(ccy1, ccy2, expiry) <= valueDte OrElse expiry = New Date(expiry.Year, 1, 1)
        Return expiry
    End Function

    Function DeliveryDate(ccy1 As String, ccy2 As String, expiryDate As Date) As Date Implements FxBPricesInterfaces.IFXCalendar.DeliveryDate
        ' Read notes from FxBPricesInterfaces
        Return SpotDate(ccy1, ccy2, expiryDate)
    End Function

    ''' <summary>
    ''' Two-day pairs first take one good-day step, with USD checked only when ChecksUSDOnFirstDay
    ''' holds; every pair then takes a final step that also checks USD. Example: EUR/USD on a
    ''' Thursday with no holidays goes to Friday, then Saturday rolls to Monday.
    ''' </summary>
    Function SpotDate(ccy1 As String, ccy2 As String, horizonDate As Date) As Date Implements FxBPricesInterfaces.IFXCalendar.SpotDate
        ' Read notes from FxBPricesInterfaces
        Dim SpotDateU As Date = horizonDate

        If SpotDays(ccy1, ccy2) = 2 Then
            If ChecksUSDOnFirstDay(ccy1, ccy2) = True Then
                SpotDateU = NextGoodDate(SpotDateU.AddDays(1), ccy1, ccy2, HolidayRule.checkUSDHolidaysToo)
            Else
                SpotDateU = NextGoodDate(SpotDateU.AddDays(1), ccy1, ccy2, HolidayRule.explicitlyIgnoreUSDHolidays)
            End If
        End If
        ' For one-day pairs this is the only step, so USD/JPY on a Thursday settles on Friday.
        SpotDateU = NextGoodDate(SpotDateU.AddDays(1), ccy1, ccy2, HolidayRule.checkUSDHolidaysToo)
        Return SpotDateU
    End Function

    ''' <summary>
    ''' The tenor overloads label the cached record with the tenor; the date overloads store a
    ''' record without one.
    ''' </summary>
    Function BusinessDaysCount(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Integer Implements FxBPricesInterfaces.IFXCalendar.BusinessDaysCount
        ' Read notes from FxBPricesInterfaces
        Return Me.DteCache(todayUTC, tenor, ccy1, ccy2).business
    End Function

    Function BusinessDaysCount(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Integer Implements FxBPricesInterfaces.IFXCalendar.BusinessDaysCount
        ' Read notes from FxBPricesInterfaces
        Return Me.DteCache(todayUTC, expiryUTC, ccy1, ccy2).business
    End Function

    Function VolatilityWeight(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Double Implements FxBPricesInterfaces.IFXCalendar.VolatilityWeight
        ' Read notes from FxBPricesInterfaces
        Return Me.DteCache(todayUTC, tenor, ccy1, ccy2).volweight
    End Function

    Function VolatilityWeight(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Double Implements FxBPricesInterfaces.IFXCalendar.VolatilityWeight
        ' Read notes from FxBPricesInterfaces
        Return Me.DteCache(todayUTC, expiryUTC, ccy1, ccy2).volweight
    End Function

    ''' <summary>
    ''' Resolves the tenor first but calls the date overload, so the record used here is not
    ''' labelled with the tenor.
    ''' </summary>
    Function CalendarDaysCount(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Integer Implements FxBPricesInterfaces.IFXCalendar.CalendarDaysCount
        ' Read notes from FxBPricesInterfaces
        Dim expiryUTC As Date
        expiryUTC = ExpiryDate(todayUTC, tenor, ccy1, ccy2)
        Return Me.CalendarDaysCount(todayUTC, expiryUTC, ccy1, ccy2)
    End Function

    Function CalendarDaysCount(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Integer Implements FxBPricesInterfaces.IFXCalendar.CalendarDaysCount
        ' Read notes from FxBPricesInterfaces
        Return Me.DteCache(todayUTC, expiryUTC, ccy1, ccy2).calendar
    End Function

    Function CalendarDaysFractional(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Double Implements FxBPricesInterfaces.IFXCalendar.CalendarDaysFractional
        ' Read notes from FxBPricesInterfaces
        Return CFXCalendar.DaysFractional(todayUTC, expiryUTC)
    End Function

    ''' <summary>
    ''' Fractional days between two instants, from seconds divided by 86400 and passed to RoundPrice
    ''' with 5 digits; 12 hours gives 0.5.
    ''' </summary>
    Public Shared Function DaysFractional(todayUTC As Date, expiryUTC As Date) As Double
        Dim rT0 As Double = modSharedFunctions.RoundPrice(DateAndTime.DateDiff(DateInterval.Second, todayUTC, expiryUTC) / 86400#, 5)

        ' Any zero or negative result, such as an expiry already passed, becomes 0.00001, so
        ' callers never get a zero or negative time; the loop runs at most once.
        Do Until rT0 > 0.0#
            rT0 = 0.00001
        Loop
        Return rT0
    End Function

    ''' <summary>
    ''' The date part of the input, moved one day on when the time is past that date's roll time.
    ''' </summary>
    Function CurrentCalendarDay(todayUTC As Date, ccy1 As String, ccy2 As String, forceUSDRolltime As Boolean) As Date Implements FxBPricesInterfaces.IFXCalendar.CurrentCalendarDay
        ' Read notes from FxBPricesInterfaces
        Dim inputDateUTC As Date = New Date(todayUTC.Year, todayUTC.Month, todayUTC.Day)
        Dim rolltimeUTC As Date = Me.RollTimeUTC(todayUTC, ccy1, ccy2, forceUSDRolltime)
        If todayUTC > rolltimeUTC Then inputDateUTC = DateAdd(DateInterval.Day, 1, inputDateUTC)
        Return inputDateUTC
    End Function

    ''' <summary>
    ''' Rolls the current calendar day forward to the first good day for the pair's own calendars.
    ''' </summary>
    Function CurrentBusinessDay(todayUTC As Date, ccy1 As String, ccy2 As String, forceUSDRolltime As Boolean) As Date Implements FxBPricesInterfaces.IFXCalendar.CurrentBusinessDay
        ' Read notes from FxBPricesInterfaces
        Dim calendarDay As Date = Me.CurrentCalendarDay(todayUTC, ccy1, ccy2, forceUSDRolltime)
        Return Me.NextGoodDate(calendarDay, ccy1, ccy2, HolidayRule.noRule)
    End Function

    ''' <summary>
    ''' Returns the roll instant in UTC on the date of the input. The time of day in the input is
    ''' dropped, so only the date picks the hour.
    ''' </summary>
    Function RollTimeUTC(inputDateUTC As Date, ccy1 As String, ccy2 As String, forceUSDRolltime As Boolean) As Date Implements FxBPricesInterfaces.IFXCalendar.RollTimeUTC
        ' Read notes from FxBPricesInterfaces
        Dim standardHour As Integer
        Dim daylightHour As Integer
        Dim rollZone As SimpleTimeZone
        Dim rollHour As Integer

        If forceUSDRolltime Then
            ccy1 = "USD" : ccy2 = "USD"
        End If
        inputDateUTC = New Date(inputDateUTC.Year, inputDateUTC.Month, inputDateUTC.Day)

        ' The Sydney-based hours apply only when the first currency is NZD or the second is AUD
        ' and the date is not a Friday; a forced USD roll always takes the other branch.
        If inputDateUTC.DayOfWeek <> DayOfWeek.Friday AndAlso (ccy1.ToUpper = "NZD" Or ccy2.ToUpper = "AUD") Then
            rollZone = New SimpleTimeZone(New TimeSpan(12, 0, 0), "Sydney", "A.U.S. Eastern Standard Time", New TimeSpan(1, 0, 0),
                                          "A.U.S. Eastern Daylight Time", "A.U.S. Eastern Daylight Time",
                                          New DaylightTimeChange(9, DayOfWeek.Sunday, 4, New TimeSpan(2, 0, 0)),
                                          New DaylightTimeChange(4, DayOfWeek.Sunday, 0, New TimeSpan(2, 0, 0)))
            ' Roll hour is 19:00 UTC in standard time and 18:00 UTC while the zone is in daylight
            ' time.
            standardHour = 19 : daylightHour = 18
        Else
            'Rollover time is generally 5PM New York.
            rollZone = New SimpleTimeZone(New TimeSpan(-5, 0, 0), "Eastern Time", "Eastern Standard Time", New TimeSpan(1, 0, 0),
                                          "Eastern Daylight Time", "Eastern Daylight Time",
                                          New DaylightTimeChange(3, DayOfWeek.Sunday, 1, New TimeSpan(2, 0, 0)),
                                          New DaylightTimeChange(11, DayOfWeek.Sunday, 0, New TimeSpan(2, 0, 0)))
            ' 22:00 and 21:00 UTC are 17:00 in New York at UTC-5 and UTC-4.
            standardHour = 22
            daylightHour = 21
        End If

        rollHour = standardHour
        ' Daylight time is tested at noon UTC on the date, not at the roll instant itself.
        If rollZone.IsDaylightSavingTime(inputDateUTC.AddHours(12)) Then
            rollHour = daylightHour
        End If

        Return New Date(inputDateUTC.Year, inputDateUTC.Month, inputDateUTC.Day, rollHour, 0, 0)
    End Function

    ''' <summary>
    ''' Returns the input date at 15:00 UTC, or at 14:00 UTC when the Eastern zone is in daylight
    ''' time at midnight of that date.
    ''' </summary>
    Friend Function ToHongKongDay(ByVal InputDateUTC As Date) As Date
        Dim rollZone As SimpleTimeZone
        Dim standardHour As Integer
        Dim daylightHour As Integer
        Dim rollHour As Integer

        rollZone = New SimpleTimeZone(New TimeSpan(-5, 0, 0), "Eastern Time", "Eastern Standard Time", New TimeSpan(1, 0, 0),
                                      "Eastern Daylight Time", "Eastern Daylight Time",
                                      New DaylightTimeChange(3, DayOfWeek.Sunday, 1, New TimeSpan(2, 0, 0)),
                                      New DaylightTimeChange(11, DayOfWeek.Sunday, 0, New TimeSpan(2, 0, 0)))
        standardHour = 15 : daylightHour = 14

        rollHour = standardHour
        If rollZone.IsDaylightSavingTime(InputDateUTC.Date) Then
            rollHour = daylightHour
        End If

        Return New Date(InputDateUTC.Year, InputDateUTC.Month, InputDateUTC.Day, rollHour, 0, 0)
    End Function

    ''' <summary>
    ''' In VB, And binds tighter than Or, so each currency test pairs with its own partner test. The
    ''' listed pairs settle in one day and all others in two; order matters, so USD/CAD gives 1 but
    ''' CAD/USD gives 2.
    ''' </summary>
    Private Function SpotDays(ByVal ccy1 As String, ccy2 As String) As Integer
        Dim result As Integer = 2

        ccy1 = ccy1.ToUpper : ccy2 = ccy2.ToUpper

        If ccy1 = "NZD" And (ccy2 = "JPY" Or ccy2 = "AUD" Or ccy2 = "GBP") Or ccy1 = "USD" And (ccy2 = "JPY" Or ccy2 = "CAD") Or ccy1 = "EUR" And ccy2 = "CHF" Then result = 1
        Return result
    End Function

    ''' <summary>
    ''' Decides whether the first of two spot steps also checks USD; the test uses the first
    ''' currency for NZD, EUR and CHF and the second for USD, TRY and CZK.
    ''' </summary>
    Private Function ChecksUSDOnFirstDay(ByVal ccy1 As String, ccy2 As String) As Boolean

        ccy1 = ccy1.ToUpper : ccy2 = ccy2.ToUpper

        If ccy1 = "NZD" Or ccy2 = "USD" Or ccy1 = "EUR" Or ccy2 = "TRY" Or ccy1 = "CHF" Or ccy2 = "CZK" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns the input itself when it is already good; a WeekDayIncrement of -1 walks backward.
    ''' The loop only ends when some date qualifies.
    ''' </summary>
    Private Function NextGoodDate(inputDateUTC As Date, ccy1 As String, ccy2 As String, rule As HolidayRule, Optional ByVal WeekDayIncrement As Integer = 1) As Date
        Dim outputDate As Date = inputDateUTC

        Do Until IsGoodDate(outputDate, ccy1, ccy2, rule) = True
            outputDate = outputDate.AddDays(WeekDayIncrement)
        Loop
        Return outputDate
    End Function

    ''' <summary>
    ''' Weight of one day for the pair. The smaller of the two currency weights is taken (1 when a
    ''' currency has no record), both modifiers are added, and the sum is floored. Example: weights
    ''' 1 and 0.5 with modifiers -0.8 and 0 give -0.3, floored to 0.
    ''' </summary>
    Private Function DayVolWeight(ByVal inputDate As Date, ccy1 As String, ccy2 As String) As Double

        Dim day1Cache As CFXDay
        Dim day2Cache As CFXDay
        Dim weight1 As Double : Dim weight2 As Double
        Dim volWeight As Double
        Dim floorWeight As Double

        day1Cache = m_days(inputDate, ccy1)
        day2Cache = m_days(inputDate, ccy2)

        weight1 = 1.0#
        If day1Cache IsNot Nothing Then weight1 = day1Cache.VolWeight
        weight2 = 1.0#
        If day2Cache IsNot Nothing Then weight2 = day2Cache.VolWeight

        volWeight = Math.Min(weight1, weight2)
        floorWeight = 0.0#
        ' The floor is 0 unless the base weight is already negative: weights -0.2 and 1 with
        ' modifier +0.1 give -0.1, which is kept.
        If volWeight < 0.0# Then floorWeight = volWeight

        If day1Cache IsNot Nothing Then volWeight += day1Cache.VolWeightModifier
        If day2Cache IsNot Nothing Then volWeight += day2Cache.VolWeightModifier

        If volWeight < floorWeight Then volWeight = floorWeight
        Return volWeight
    End Function

    ''' <summary>
    ''' A currency with no CFXDay record for the date counts as good, so a date fails only when a
    ''' present record says it is not a good business day.
    ''' </summary>
    Private Function IsGoodDate(ByVal checkDate As Date, ByVal ccy1 As String, ccy2 As String, rule As HolidayRule) As Boolean
        Dim day1 As CFXDay = Nothing
        Dim day2 As CFXDay = Nothing
        Dim usdDay As CFXDay
        Dim appliedRule As HolidayRule

        usdDay = Nothing
        day1 = m_days(checkDate, ccy1)
        day2 = m_days(checkDate, ccy2) : appliedRule = rule

        ' This rule removes USD only as the first currency and HKD only as the second, so it does
        ' nothing for pairs such as EUR/USD.
        If appliedRule = HolidayRule.explicitlyIgnoreUSDHolidays Then
            If ccy1.ToUpper.Equals("USD") Then day1 = Nothing
            If ccy2.ToUpper.Equals("HKD") Then day2 = Nothing
        ElseIf appliedRule = HolidayRule.checkUSDHolidaysToo Then
            ' The USD calendar is added for pairs like EUR/GBP, but not when USD is first or HKD
            ' is second.
            If ccy1.ToUpper.Equals("USD") = False And ccy2.ToUpper.Equals("HKD") = False Then
                usdDay = m_days(checkDate, "USD")
            End If
        End If

        Return (day1 Is Nothing OrElse day1.GoodBusinessDay) _
        And (day2 Is Nothing OrElse day2.GoodBusinessDay) _
        And (usdDay Is Nothing OrElse usdDay.GoodBusinessDay)

    End Function

    ''' <summary>
    ''' Cached dates and counts were derived from the old day records, so both caches are emptied.
    ''' </summary>
    Private Sub OnDaysReloaded() Handles m_days.DaysReloaded
        m_expiryCaches.Clear()
        m_dteCaches.Clear()
    End Sub

    ' Ceci a été ajouté par Visual Basic pour implémenter correctement le modèle Supprimer pouvant libérer des ressources.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call with disposing True releases m_days and empties the caches; later
        ' calls do nothing.
        If Me.m_disposed = False Then
            If disposing Then
                m_days.Dispose()
                m_days = Nothing
                OnDaysReloaded()
            End If
        End If
        Me.m_disposed = True
    End Sub

    ' Ce code a été ajouté par Visual Basic pour implémenter correctement le modèle Supprimer pouvant libérer des ressources.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Placez le code de nettoyage dans Dispose(ByVal disposing As Boolean).
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    <DataContract()>
    Friend Class ExpiryKey
        ''' <summary>
        ''' Identifies one day-count record; the DataMember names give short serialized field names.
        ''' </summary>
        <DataMember(Name:="exp")> Public ReadOnly Expiry As Date
        <DataMember(Name:="c1")> Public ReadOnly FirstCurrency As String
        <DataMember(Name:="c2")> Public ReadOnly SecondCurrency As String

        Sub New(ByVal ExpirationDate As Date, ccy1 As String, ccy2 As String)
            Expiry = ExpirationDate
            ' Stores the currency that sorts higher first, so EUR/USD and USD/EUR share a key with
            ' FirstCurrency "USD".
            If String.Compare(ccy1, ccy2) > 0 Then FirstCurrency = ccy1 : SecondCurrency = ccy2 Else FirstCurrency = ccy2 : SecondCurrency = ccy1
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals5(TryCast(obj, ExpiryKey))
        End Function

        Public Function Equals5(r1 As ExpiryKey) As Boolean
            Dim isEqual As Boolean

            If r1 Is Nothing OrElse Expiry <> r1.Expiry OrElse FirstCurrency <> r1.FirstCurrency OrElse SecondCurrency <> r1.SecondCurrency Then
                isEqual = False
            Else
                isEqual = True
            End If
            Equals5 = isEqual
        End Function

        ''' <summary>
        ''' Mixes expiry and both currencies with the 17/23 scheme in a Long; a missing currency
        ''' adds a fixed constant instead of a string hash.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hash As Long = 17
            Try
                hash = ((hash * 23) + Me.Expiry.GetHashCode())
                If Me.FirstCurrency IsNot Nothing Then hash = ((hash * 23) + Me.FirstCurrency.GetHashCode()) Else hash = ((hash * 23) + 23)
                If Me.SecondCurrency IsNot Nothing Then hash = ((hash * 23) + Me.SecondCurrency.GetHashCode()) Else hash = ((hash * 23) + 24)
            Catch
            End Try

            GetHashCode = modSharedFunctions.LongToIntegerNoOverflow(hash)
        End Function
    End Class

    ''' <summary>
    ''' Tenor cache key; unlike ExpiryKey, it keeps the currency order as given.
    ''' </summary>
    Private Class TenorKey
        Public ReadOnly Tenor As String
        Public ReadOnly FirstCurrency As String
        Public ReadOnly SecondCurrency As String

        Sub New(ByVal Tenor As String, ccy1 As String, ccy2 As String)

            ' Upper-casing makes tenor keys case-insensitive. A Nothing tenor throws here. The
            ' currencies keep their order, as spot days and holiday rules depend on it.
            Me.Tenor = Tenor.ToUpper

            FirstCurrency = ccy1 : SecondCurrency = ccy2
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals3(TryCast(obj, TenorKey))
        End Function

        Public Function Equals3(r1 As TenorKey) As Boolean
            Dim isEqual As Boolean

            If r1 Is Nothing OrElse Tenor <> r1.Tenor OrElse FirstCurrency <> r1.FirstCurrency OrElse SecondCurrency <> r1.SecondCurrency Then
                isEqual = False
            Else
                isEqual = True
            End If
            Equals3 = isEqual
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim hash As Long = 17
            Try
                If Me.Tenor IsNot Nothing Then hash = ((hash * 23) + Me.Tenor.GetHashCode()) Else hash = ((hash * 23) + 22)
                If Me.FirstCurrency IsNot Nothing Then hash = ((hash * 23) + Me.FirstCurrency.GetHashCode()) Else hash = ((hash * 23) + 23)
                If Me.SecondCurrency IsNot Nothing Then hash = ((hash * 23) + Me.SecondCurrency.GetHashCode()) Else hash = ((hash * 23) + 24)
            Catch
            End Try

            GetHashCode = modSharedFunctions.LongToIntegerNoOverflow(hash)
        End Function
    End Class

    ''' <summary>
    ''' Cached day counts for one expiry and pair: calendar days, business days, summed volatility
    ''' weight and days in the year from today.
    ''' </summary>
    <DataContract()>
    Public Class dteDayCache
        <DataMember(Name:="cal")> Public ReadOnly calendar As Integer
        <DataMember(Name:="bus")> Public ReadOnly business As Integer
        <DataMember(Name:="vw")> Public ReadOnly volweight As Double
        <DataMember(Name:="diy")> Public ReadOnly daysInYear As Integer
        ''' <summary>
        ''' Tenor labels that have resolved to this expiry; DteCache appends to it under m_lock.
        ''' </summary>
        <DataMember(Name:="t")> Public ReadOnly tenors As List(Of String)
        <DataMember(Name:="key")> Private m_key As ExpiryKey

        Public ReadOnly Property ExpirationDate As Date
            Get
                Return Me.m_key.Expiry
            End Get
        End Property

        ''' <summary>
        ''' Tenor is Nothing when the record is created by a date overload, and that Nothing is kept
        ''' as the list's first entry.
        ''' </summary>
        Friend Sub New(ByVal Tenor As String, ByVal Calendar As Integer, ByVal business As Integer, volweight As Double, Diy As Integer, ByRef key As ExpiryKey)
            Me.tenors = New List(Of String)
            Me.tenors.Add(Tenor)
            Me.calendar = Calendar
            Me.business = business
            Me.volweight = volweight
            Me.daysInYear = Diy
            Me.m_key = key
        End Sub
    End Class


End Class
End Namespace
