Imports System.Globalization

Namespace FxBPrices.Globalization

    ''' <summary>
    ''' A time zone with a fixed standard offset and yearly daylight-saving rules given as
    ''' DaylightTimeChange (the day daylight time starts and the day standard time returns).
    ''' </summary>
    <Serializable()>
    Public Class SimpleTimeZone
        Inherits TimeZone

        Private ReadOnly _standardOffset As TimeSpan
        Private ReadOnly _displayName As String
        Private ReadOnly _standardName As String
        Private ReadOnly _daylightDelta As TimeSpan
        Private ReadOnly _daylightName As String
        Private ReadOnly _daylightStart As DaylightTimeChange
        Private ReadOnly _standardStart As DaylightTimeChange

        Public Sub New(standardOffset As TimeSpan, displayName As String, standardName As String, daylightDelta As TimeSpan,
                       daylightName As String, daylightDisplayName As String, daylightStart As DaylightTimeChange, standardStart As DaylightTimeChange)
            _standardOffset = standardOffset
            _displayName = displayName
            _standardName = standardName
            _daylightDelta = daylightDelta
            _daylightName = daylightName
            _daylightStart = daylightStart
            _standardStart = standardStart
        End Sub

        Public Overrides ReadOnly Property StandardName As String
            Get
                Return _standardName
            End Get
        End Property

        Public Overrides ReadOnly Property DaylightName As String
            Get
                Return _daylightName
            End Get
        End Property

        Public Overrides Function GetDaylightChanges(year As Integer) As DaylightTime
            Return New DaylightTime(_daylightStart.GetDate(year), _standardStart.GetDate(year), _daylightDelta)
        End Function

        ''' <summary>The offset from UTC at the given local time.</summary>
        Public Overrides Function GetUtcOffset(time As Date) As TimeSpan
            If IsDaylightSavingTime(time) Then Return _standardOffset + _daylightDelta
            Return _standardOffset
        End Function

        Public Overrides Function ToString() As String
            Return _displayName
        End Function

    End Class

End Namespace
