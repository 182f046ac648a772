Imports System.Globalization

Namespace Utilities

    ''' <summary>
    ''' Numbers and dates to and from text in the invariant form the workspace files use: a point
    ''' for the decimals, a comma to group thousands.
    ''' </summary>
    Public Module Conversion

        Public Const DateTimeFormat As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>Compares the calendar days only, ignoring the time: -1, 0 or 1.</summary>
        Public Function CompareDates(ByVal date1 As Date, ByVal date2 As Date) As Integer
            Return Date.Compare(date1.Date, date2.Date)
        End Function

        ''' <summary>Throws a FormatException for text that is no number.</summary>
        Public Function StrToDouble(ByVal value As String) As Double
            Return Double.Parse(value, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Throws a FormatException for text that is no whole number.</summary>
        Public Function StrToInt(ByVal value As String) As Integer
            Return Integer.Parse(value, NumberStyles.Integer Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture)
        End Function

        Public Function DateTimeToStr(ByVal value As Date, Optional ByVal format As String = DateTimeFormat) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A short date with the time of day, with or without the seconds.</summary>
        Public Function DateTimeShortStrFormat(ByVal withSeconds As Boolean) As String
            Return If(withSeconds, "dd-MMM-yy HH:mm:ss", "dd-MMM-yy HH:mm")
        End Function

    End Module

End Namespace
