' Resolves the bridge server's address, checks the server's version, and works out market opening
' and closing times from the resource XML settings and Windows time zones. GetIpAddress turns a
' URL or host name into a DNS host name and passes it to VerifyServerVersion. VerifyServerVersion
' asks m_btConnector for the server's version XML and returns the host the connector reports only
' when that version meets MinimumServerVersion. Failures reach callers as Err.Raise errors.
' OpeningDateTime is derived from ClosingDateTime of the previous day, and both read the closing
' time and hour offset from m_resourceXMLDoc. The calendar accessors need mcFXCalendar to be set
' first.
Option Strict Off
Option Explicit On


Imports FxBPrices
Imports Newtonsoft.Json.Linq
Imports BridgeTraderInterfaces.Models.RiskPosition
Imports Newtonsoft.Json
Imports System.Net

Partial Public Class CBridgeTrader
    Implements BridgeTraderInterfaces.IBridgeTrader
    Implements System.IDisposable
    Implements IBTConnector

    ''' <summary>
    ''' Server version text from the latest VerifyServerVersion call. It is stored before the
    ''' version comparison, so it is set even when the check fails.
    ''' </summary>
    Dim m_vServerVersion As String

#Region "Private Helper Methods"
    ''' <summary>
    ''' Accepts a full URL or a bare host name and returns the host reported by the connector once
    ''' the version check passes. Errors are raised with codes 10001 or 10002.
    ''' </summary>
    Private Function GetIpAddress(ByVal s As String) As String
        ' Get hostname from sHTTP
        Dim Hostname As String = If(s.Contains("://"), New Uri(s).Host, s).ToLower()
        Dim Error_Renamed As System.Exception
        Dim host As System.Net.IPHostEntry
        host = Nothing
        Try
            ' A DNS failure is only logged here. host stays Nothing, and the Else branch then
            ' tries the unresolved name directly.
            host = System.Net.Dns.GetHostEntry(Hostname)
        Catch e As System.Exception
            LogException("GetHostEntry returned error:-", e, ElsymLogger.LogLevel.Normal)
        End Try

        Dim result As String = ""
        If Not host Is Nothing AndAlso host.HostName.Length > 0 Then
            Try
                result = VerifyServerVersion("http://" + host.HostName)

            Catch e As System.Exception
                Error_Renamed = e
                LogMessage("Getting IP From hostname = :" & host.HostName, ElsymLogger.LogLevel.Normal, False)
                ' An incompatible-version error is final, so only other errors get one more
                ' attempt against the same host.
                If Not Error_Renamed.Message.Contains(modBridgeTraderHelper.gstrErrIncompatibleVersion) Then
                    Try
                        result = VerifyServerVersion("http://" & host.HostName)
                        Error_Renamed = Nothing
                    Catch e2 As System.Exception
                        LogMessage("HostName Does not resolve IP :" + host.HostName, ElsymLogger.LogLevel.Normal, False)
                        Error_Renamed = e2
                    End Try
                End If
            End Try
        Else
            Try
                LogMessage("GetHostEntry resolved next to nothing or no hostname found", ElsymLogger.LogLevel.Normal, False)
                result = VerifyServerVersion("http://" & Hostname)
            Catch e2 As System.Exception

                Error_Renamed = e2
            End Try
        End If
        ' Both an incompatible version and an unavailable server are reported as server
        ' unavailable (10002). Any other failure is reported as host not resolved (10001).
        If Not (Error_Renamed Is Nothing) Then
            If Error_Renamed.Message.Contains(modBridgeTraderHelper.gstrErrIncompatibleVersion) = True _
                Or Error_Renamed.Message.Contains(modBridgeTraderHelper.gstrErrServerUnavailable) = True Then
                Err.Raise(vbObjectError + 10002, modBridgeTraderHelper.gstrErrSource, modBridgeTraderHelper.gstrErrServerUnavailable)
            ElseIf Not Error_Renamed.Message.Contains(modBridgeTraderHelper.gstrErrIncompatibleVersion) Then
                Err.Raise(vbObjectError + 10001, modBridgeTraderHelper.gstrErrSource, modBridgeTraderHelper.gstrErrHostNotResolved)
            Else
                Err.Raise(vbObjectError + 10005, modBridgeTraderHelper.gstrErrSource, modBridgeTraderHelper.gstrErrIncompatibleVersion)
            End If

        End If
        LogMessage("GetIPAddress():- Returning :" & result, ElsymLogger.LogLevel.Normal, False)
        Return result
    End Function
    ''' <summary>
    ''' The cast needs the calendar to be the concrete FxBPrices.CFXCalendar. Reading Calendar
    ''' throws first if no calendar is set.
    ''' </summary>
    Friend ReadOnly Property CalendarVersion As System.Version
        Get
            Return CType(Calendar, FxBPrices.CFXCalendar).FXDays.Version
        End Get
    End Property
    ReadOnly Property Calendar() As FxBPricesInterfaces.IFXCalendar
        Get
            If mcFXCalendar Is Nothing Then
                Throw New Exception("Calendar not initialised.")
            End If
            Return mcFXCalendar
        End Get
    End Property

    Private Sub getPricesCalendar()
        ' CalendarVersion is read outside the Try, so an uninitialised calendar throws to the
        ' caller instead of being logged.
        LogMessage("Getting Calendar version(" & CalendarVersion.ToString & ") from FXBRemoting server", ElsymLogger.LogLevel.Normal, False)
        Try
            ' Without a remote connection this does nothing, and GetPrices failures are only
            ' logged.
            If Not m_btRemote Is Nothing Then
                m_btRemote.GetPrices()
            End If

        Catch e As Exception
            LogException("GetFXCalendar Failed:-", e, ElsymLogger.LogLevel.Normal)
        End Try


    End Sub


    ''' <summary>
    ''' Opening is taken as the closing time that follows one day before referenceDate. The offset
    ''' applied depends on whether a daylight saving change falls between the two dates.
    ''' </summary>
    Public Function OpeningDateTime(referenceDate As Date) As Date _
        Implements BridgeTraderInterfaces.IBridgeTrader.OpeningDateTime
        Dim tzOffset As Integer
        tzOffset = GetNodeInteger(m_resourceXMLDoc, modBridgeTraderHelper.gstrKeyTimeZoneOffset, 0)
        Dim tempRefDate As Date
        tempRefDate = referenceDate.AddDays(-1)
        Dim tz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(modBridgeTraderHelper.getSgiltarUniqueid)
        Dim isinDST1, isintempdate As Boolean
        isinDST1 = tz.IsDaylightSavingTime(referenceDate)
        isintempdate = tz.IsDaylightSavingTime(tempRefDate)
        ' Example: with an offset of 1, if referenceDate is in daylight saving time and the
        ' previous day is not, the previous day is moved back one hour before ClosingDateTime is
        ' called. In the reverse case it is moved forward one hour.
        If (isinDST1 And Not isintempdate) Then
            tempRefDate = tempRefDate.AddHours(-1 * tzOffset)
        ElseIf (Not isinDST1 And isintempdate) Then
            tempRefDate = tempRefDate.AddHours(tzOffset)
        End If

        Return ClosingDateTime(tempRefDate)
    End Function

    ''' <summary>
    ''' Returns the first closing time strictly after referenceDate. The closing time is built from
    ''' the configured time text and shifted by the hour offset while daylight saving time applies.
    ''' </summary>
    Public Function ClosingDateTime(referenceDate As Date) As Date _
        Implements BridgeTraderInterfaces.IBridgeTrader.ClosingDateTime
        Dim sOffset As String
        sOffset = GetNodeText(m_resourceXMLDoc, modBridgeTraderHelper.gstrKeyClosingTime)
        Dim tzOffset As Integer
        tzOffset = GetNodeInteger(m_resourceXMLDoc, modBridgeTraderHelper.gstrKeyTimeZoneOffset, 0)

        Try
            Dim windowsCloseDateTime As Date = referenceDate.Date
            Dim isdst As Boolean
            Dim displayminute As Integer = 0
            Dim hours = 0
            Dim minutes = 0

            ' Empty text, or text starting with "open" or "close", skips parsing, so the close
            ' stays at midnight of the reference date.
            If (Not String.IsNullOrEmpty(sOffset)) AndAlso Not sOffset.StartsWith("open") AndAlso Not sOffset.StartsWith("close") Then
                hours = 0
                minutes = 0
                displayminute = 0
                hours = CInt(sOffset.Substring(0, sOffset.IndexOf(getNumberSeperatorCharacter)))
                ' Minutes are read only when the text is at least five characters long. They are
                ' the two characters after the minute character.
                If Not sOffset.Length < 5 Then
                    minutes = CInt(sOffset.Substring(sOffset.IndexOf(getMinuteOffsetChar) + 1, 2))
                End If
                ' A third component is read only when the text holds more than one "-". It is
                ' taken from the two characters after the last separator.
                If (sOffset.IndexOf("-") <> sOffset.LastIndexOf("-")) Then
                    displayminute = CInt(sOffset.Substring(sOffset.LastIndexOf(getNumberSeperatorCharacter) + 1, 2))
                End If
                windowsCloseDateTime = windowsCloseDateTime + New TimeSpan(hours, minutes, displayminute)
            End If

            Dim tz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(modBridgeTraderHelper.getMnemonicUniqueID)
            isdst = False
            ' During daylight saving time the close moves by the offset. It then rolls a day if
            ' the reference time is already past it.
            If tz.IsDaylightSavingTime(windowsCloseDateTime) Then
                windowsCloseDateTime = windowsCloseDateTime.AddHours(tzOffset)
                isdst = True
                If referenceDate >= windowsCloseDateTime Then
                    windowsCloseDateTime = windowsCloseDateTime.AddDays(1)
                End If
            End If

            ' Example: with referenceDate at 18:30 and a close of 17:00 the same day, the close
            ' moves to 17:00 the next day.
            If referenceDate >= windowsCloseDateTime Then
                windowsCloseDateTime = windowsCloseDateTime.AddDays(1)
            End If

            ' Rolling forward a day can cross into daylight saving time, so the shift is applied
            ' after the roll and the close is checked again.
            If (Not isdst And tz.IsDaylightSavingTime(windowsCloseDateTime)) Then
                windowsCloseDateTime = windowsCloseDateTime.AddHours(tzOffset)
                If referenceDate >= windowsCloseDateTime Then
                    windowsCloseDateTime = windowsCloseDateTime.AddDays(1)
                End If
            End If

            ' If the roll left daylight saving time, the earlier shift is undone.
            If (isdst And Not tz.IsDaylightSavingTime(windowsCloseDateTime)) Then
                windowsCloseDateTime = windowsCloseDateTime.AddHours(-1 * tzOffset)
            End If

            Return windowsCloseDateTime
        Catch e As Exception
            LogException("ClosingDateTime() returned error :-", e, ElsymLogger.LogLevel.Normal)
            Dim reftime As Date = referenceDate.Date
            Return reftime.AddDays(1)
        End Try

    End Function

    ''' <summary>
    ''' Succeeds only when the server's major.minor.build is at least MinimumServerVersion. The
    ''' revision is ignored and an equal build passes. Errors from m_btConnector.Version are not caught
    ''' here.
    ''' </summary>
    Private Function VerifyServerVersion(ByVal s As String) As String
        Dim result As String
        Dim serverParts() As String
        Dim minimumParts() As String
        Dim versionOk As Boolean
        Dim serverVersion As System.Version
        Dim xmlDoc As New System.Xml.XmlDocument
        versionOk = False
        Dim response As String = ""
        Dim hostOut As String = ""
        ' This call sits outside the Try, so connector errors reach GetIpAddress, which reads
        ' their message to choose the raised error.
        response = m_btConnector.Version(s, hostOut)
        Try
            xmlDoc.LoadXml(response)
            m_vServerVersion = GetNodeText(xmlDoc, modBridgeTraderHelper.gstrKeyServerVersion)
            If Len(m_vServerVersion) > 0 Then
                serverParts = Split(m_vServerVersion, "")
                minimumParts = Split(Me.MinimumServerVersion, "")
                serverVersion = New System.Version(0, 0, 0, 0)
                Dim minimumVersion As System.Version = New System.Version(0, 0, 0, 0)
                Try
                    serverVersion = New System.Version(CInt(serverParts(0)), CInt(serverParts(1)), CInt(serverParts(2)), 0)
                Catch ex As Exception
                End Try
                Try
                    minimumVersion = New System.Version(CInt(minimumParts(0)), CInt(minimumParts(1)), CInt(minimumParts(2)), 0)
                Catch ex As Exception
                End Try
                ' Example: server 2.1.5 against a minimum of 2.1.5 passes on an equal build.
                ' Server 2.0.9 against 2.1.0 fails at the minor number.
                If serverVersion.Major > minimumVersion.Major Then
                    versionOk = True
                ElseIf serverVersion.Major = minimumVersion.Major Then
                    If serverVersion.Minor > minimumVersion.Minor Then
                        versionOk = True
                    ElseIf serverVersion.Minor = minimumVersion.Minor Then
                        If serverVersion.Build >= minimumVersion.Build Then
                            versionOk = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        ' On success the host reported by the connector becomes the result of GetIpAddress.
        If versionOk Then
            result = hostOut
        Else
            LogMessage("", ElsymLogger.LogLevel.Normal, False)
            LogMessage("" & Left(response, 400), ElsymLogger.LogLevel.Normal, True)
            ' Err.Raise leaves the function here, so the assignment below does not run.
            Err.Raise(vbObjectError + 10005, modBridgeTraderHelper.gstrErrSource, modBridgeTraderHelper.gstrErrIncompatibleVersion)
            result = ""
        End If
        Return result
    End Function
#End Region


End Class
