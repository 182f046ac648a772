' Connects the trader to its remote services, handles login and session web calls, forwards price,
' quote and report requests, and tears everything down. init builds one remoting address from the
' site name and a login timeout read from the resource XML, then connects m_btRemote. Page calls
' go through GetWebPage or IBridgeTrader_GetPage. Report, quote and trading calls go through
' m_btRemote, and price calls go through the prices remote. The Record* methods forward to
' mFXBStats only while it is set. Dispose runs the private teardown first and clears mFXBStats
' afterwards.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Synchronizer
Imports ElsymLogger
Imports FxBPrices

Partial Public Class CBridgeTrader
    Implements IBridgeTrader, IDisposable, IBTConnector


#Region " Membri di campo "
    ''' <summary>
    ''' Set from DoWarm in init. Within this file it is only written, never read.
    ''' </summary>
    Private m_BTComputeStats As Boolean
#End Region

#Region " Proprietà "
    ''' <summary>
    ''' Entries are silently dropped when no logger is attached.
    ''' </summary>
    Friend Sub Trace(ByVal s As String, ByVal ex As Exception, ByVal bm As LogLevel)
        If m_Logger Is Nothing Then Exit Sub
        m_Logger.WriteExceptionEntry(s, ex, bm)
    End Sub

    ''' <summary>
    ''' SoapAction becomes the last path segment of SiteURL. For example "a/b/site/" is trimmed to
    ''' "a/b/site", LastIndexOf gives 3, so namePos is 4 and the result is "site". With no slash,
    ''' namePos is 0 and the whole trimmed string is kept.
    ''' </summary>
    Private Sub init(ByVal DoWarm As Boolean)
        Dim SoapAction As String
        Dim namePos As Integer
        Dim startTime As DateTime
        Dim prevUris As List(Of Uri)
        Dim uriBase As Uri
        ' Defaults to 0. A zero value skips the connect and makes a warm init throw.
        Dim StartMS As Integer = GetNodeInteger(m_resourceXMLDoc, LOGIN_TIMEOUT, 0)

        SoapAction = Me.SiteURL
        SoapAction = SoapAction.Trim("/"c)
        namePos = SoapAction.LastIndexOf("/"c) + 1
        If namePos > 0 Then SoapAction = SoapAction.Substring(namePos)

        ' The logger is handed to the remote before connecting, so connection logging goes to the
        ' same sink.
        If m_Logger IsNot Nothing Then m_btRemote.ExternalLogger = m_Logger

        m_BTComputeStats = DoWarm
        ' VB And evaluates every operand here. That is harmless, since none of them has side
        ' effects.
        If DoWarm And Not String.IsNullOrEmpty(SoapAction) And StartMS <> 0 Then
            startTime = Date.UtcNow
            prevUris = New List(Of Uri)
            uriBase = Nothing
            ' If TryCreate fails, the list stays empty and Connect is still called with it.
            If Uri.TryCreate(BTRemotingAddress() & SoapAction & "/" & CStr(StartMS) & "/" & BTConnector.BTRemotingURI(), UriKind.Absolute, uriBase) Then
                prevUris.Add(uriBase)
            End If

            ' Connect timeout is 300000 ms (five minutes), with no security or compression
            ' options, and the current SessionID is passed along.
            DirectCast(m_btRemote, IRemotingClient).Connect(prevUris, 300000, SecurityOptions.None, CompressionOptions.None, Me.SessionID)
            Trace("Connect: " & CStr(Date.UtcNow.Subtract(startTime).TotalMilliseconds) & " ms", LogLevel.Info, False)

            startTime = Date.UtcNow
            Trace("Init: " & CStr(Date.UtcNow.Subtract(startTime).TotalMilliseconds) & " ms", LogLevel.Info, False)
        ElseIf DoWarm Then
            Throw New Exception(ERR_LOGIN_TIMEOUT)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing after a full teardown in which the remote was not subscribed.
    ''' </summary>
    Public ReadOnly Property RemotingClient() As IBTRemotingClient Implements IBridgeTrader.RemotingClient
        Get
            Return m_btRemote
        End Get
    End Property
#End Region

#Region " Metodi "
    ''' <summary>
    ''' Throws ERR_FATALE once the remote has been released, for example after Dispose.
    ''' </summary>
    Public Function ServerDateTime() As DateTime Implements IBridgeTrader.ServerDateTime
        If m_btRemote Is Nothing Then Throw New Exception(ERR_FATALE)
        Return m_btRemote.DateTime()
    End Function

    ''' <summary>
    ''' Clearing mFXBStats after teardown turns later Record* calls into no-ops.
    ''' </summary>
    Public Sub Dispose() Implements IBridgeTrader.Dispose, IDisposable.Dispose
        ' Teardown runs while the connector and stats are still assigned; they are cleared only
        ' afterwards.
        [Dispose](True)
        m_btConnector = Nothing
        mFXBStats = Nothing
    End Sub

    ''' <summary>
    ''' DoWarm True also logs out, detaches the calendar handler, disposes an unsubscribed remote
    ''' and closes the logger. Each resource step has its own Try, so a failure is traced at Info
    ''' level and the following steps still run.
    ''' </summary>
    Private Sub [Dispose](ByVal DoWarm As Boolean)
        Trace("Dispose(" & CStr(DoWarm) & ")", LogLevel.Info, False)

        If DoWarm Then
            Trace("IBridgeTrader_Logout()", LogLevel.Info, False)
            IBridgeTrader_Logout()
            Trace("RemoveHandler DaysReloaded", LogLevel.Info, False)
            ' This step sits outside any Try. If Calendar is not a CFXCalendar, DirectCast throws
            ' InvalidCastException and the remaining teardown is skipped.
            RemoveHandler DirectCast(Calendar, CFXCalendar).FXDays.DaysReloaded, AddressOf getPricesCalendar
        End If

        If m_Accounts IsNot Nothing Then
            Try
                Trace("IxkMjYoUcFcHnnufUnJmMHJVABU()", LogLevel.Info, False)
                DirectCast(m_Accounts, IDisposable).Dispose()
            Catch ex As Exception
                Trace(ERRORE_GENERICO_SU_DISPOSE, ex, LogLevel.Info)
            End Try
            ' Cleared even when Dispose threw, so a later Accounts read builds a fresh
            ' CBTAccounts.
            m_Accounts = Nothing
        End If
        If m_btRemote IsNot Nothing Then
            Try
                ' A subscribed remote is only unsubscribed. It stays assigned and undisposed
                ' during this call.
                If m_btRemote.Subscribed Then
                    Trace("RMpUjNfGtKYlFshAHaPYwocZtCLc()", LogLevel.Info, False)
                    m_btRemote.Unsubscribe()
                ElseIf DoWarm Then
                    Trace("m_btRemote.Dispose()", LogLevel.Info, False)
                    m_btRemote.Dispose()
                    m_btRemote = Nothing
                End If
            Catch ex As Exception
                Trace(ERR_IBTREMOTEDISPOSE, ex, LogLevel.Info)
            End Try
        End If

        ' The field ends up Nothing on both the success and the failure path.
        If _fxbRemote IsNot Nothing Then
            Try
                Trace("Prices1.Dispose()", LogLevel.Info, False)
                DirectCast(_fxbRemote, IRemotingClient).Dispose()
                _fxbRemote = Nothing
            Catch ex As Exception
                Trace("Prices 1 dispose", ex, LogLevel.Info)
            End Try
            _fxbRemote = Nothing
        End If

        Trace("closing logger", LogLevel.Info, False)
        ' The logger is closed last, so every earlier step can still trace. The cast requires a
        ' GenericLogger.
        If DoWarm Then
            If m_Logger IsNot Nothing Then
                DirectCast(m_Logger, GenericLogger).Dispose()
            End If
        End If
    End Sub
#End Region

#Region " Implementazioni "
#Region " IBridgeTrader "
#Region " Membri di sola lettura "
#Region " Accounts "
    ''' <summary>
    ''' Lazily created on first read, with this trader passed in as its owner.
    ''' </summary>
    Public ReadOnly Property Accounts() As IBTAccounts Implements IBridgeTrader.Accounts
        Get
            If m_Accounts Is Nothing Then
                m_Accounts = New CBTAccounts(Me)
            End If
            Return m_Accounts
        End Get
    End Property
#End Region
#End Region

#Region " Connessione "
#Region " Login "
    ''' <summary>
    ''' A non-empty SessionID wins over credentials; Len treats Nothing as 0. Only the password is
    ''' URL-encoded. For example, SessionID "abc" sends "sessionid=abc" by POST.
    ''' </summary>
    Public Function Login(ByVal UserID As String, ByVal Password As String, ByVal SessionID As String) As String Implements IBTConnector.Login
        Dim query As String
        If Len(SessionID) > 0 Then
            query = "sessionid=" & SessionID
        Else
            query = "userid=" & UserID & "&password=" & System.Web.HttpUtility.UrlEncode(Password)
        End If
        Return GetWebPage(Me.SiteURL, LOGIN_SU, query, btlGetPost.btlPOST, Me.Timeout, "", True)
    End Function

#End Region
#Region " Locales "
    Public Function Locales() As String Implements IBTConnector.Locales
        Return IBridgeTrader_GetPage(LOCALES_SU, "")
    End Function

    ''' <summary>
    ''' Targets the caller's Host instead of SiteURL, using GET. HostOut is passed by reference
    ''' through to GetWebPage.
    ''' </summary>
    Public Function Version(ByVal Host As String, ByRef HostOut As String) As String Implements IBTConnector.Version
        Return GetWebPage(Host, VERSION_SU, "", btlGetPost.btlGET, Me.Timeout, HostOut, True)
    End Function

#End Region
#Region " Logout "

    ''' <summary>
    ''' Logoff, TabPrivs and Reports all send the current SessionID as a query string.
    ''' </summary>
    Private Function LogOutNow() As String Implements IBTConnector.Logoff
        Return IBridgeTrader_GetPage(LOGOFF_SU, "sessionid=" & Me.SessionID)
    End Function

    Private Function GetTabPrivs() As String Implements IBTConnector.TabPrivs
        Return IBridgeTrader_GetPage(TABPRIVS_SU, "sessionid=" & Me.SessionID)
    End Function

    Private Function GetReportsList() As String Implements IBTConnector.Reports
        ' list=1 asks the reports endpoint for the list of available reports.
        Return IBridgeTrader_GetPage(REPORTS_SU, "sessionid=" & Me.SessionID & "&list=1")
    End Function

    ''' <summary>
    ''' The coverage enum is mapped to its code and the date is formatted with
    ''' FORMATO_DATA_REPORT_PER_BG. The request goes through the remoting client and always asks for
    ''' HTML.
    ''' </summary>
    Friend Function RunReport(ByVal ReportName As String, ByVal AccountNumber As String, ByVal dateReport As Date, ByVal btCoverage As BridgeTraderReportCoverages) As String
        Dim coverage As String = GetCoverageCode(btCoverage)
        Dim dateFilter As String = Format(dateReport, FORMATO_DATA_REPORT_PER_BG)
        Return m_btRemote.RunReport(ReportName, AccountNumber, dateFilter, coverage, BridgeTraderReportFormats.HTML)
    End Function
#End Region
#End Region

#End Region

#Region " Prices "
    Private Function GetAllSymbols() As ISymbolCollection Implements IBTConnector.GetAllSymbols
        Return PricesRemote.GetAllSymbols()
    End Function

    Public Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As Date) As IPrices Implements IBTConnector.GetExchangeRate
        Return PricesRemote.GetExchangeRate(Symbol, BaseCurrency, dateRequest)
    End Function

    Public Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As ICompanyPrices Implements IBTConnector.AccountCompanyPrices
        ' Requires PricesRemote to be a CPricesRemote; any other implementation makes DirectCast
        ' throw.
        Return DirectCast(PricesRemote, CPricesRemote).AccountCompanyPrices(AccountNumber, Symbol)
    End Function

#End Region

#Region " Misc "
    ''' <summary>
    ''' A fatal exception turns off stat computation on the remote even when mFXBStats is Nothing.
    ''' </summary>
    Public Sub RecordException(ByVal ScreenName As String, ByVal exMessage As String, ByVal Fatal As Boolean) Implements IBridgeTrader.RecordException
        If mFXBStats IsNot Nothing Then
            mFXBStats.RecordException(ScreenName, exMessage, Fatal)
        End If
        If Fatal Then
            If m_btRemote IsNot Nothing Then m_btRemote.SetComputeStat(False)
        End If
    End Sub

    ''' <summary>
    ''' Errors from the stats object are caught and traced, so timing never breaks the caller.
    ''' </summary>
    Public Sub RecordTiming(ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal Time_ms As Integer) Implements IBridgeTrader.RecordTiming
        If mFXBStats IsNot Nothing Then
            Try
                mFXBStats.RecordTiming(ScreenName, Category, Variable, Label, Time_ms)
            Catch ex As Exception
                Trace("Timing Error: " & Category & " (ms)", ex, LogLevel.Info)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' CInt rounds the span, so 1500.6 ms becomes 1501. A span longer than Integer.MaxValue ms
    ''' (about 24.8 days) overflows, and that error is caught and traced here. An end date earlier
    ''' than the start gives a negative value.
    ''' </summary>
    Public Sub RecordTiming(ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal dateStart As Date, ByVal dateEnd As Date) Implements IBridgeTrader.RecordTiming
        Try
            RecordTiming(ScreenName, Category, Variable, Label, CInt(dateEnd.Subtract(dateStart).TotalMilliseconds))
        Catch ex As Exception
            Trace("Timing Error: " & Category & " (dates)", ex, LogLevel.Info)
        End Try
    End Sub

    Public Sub RecordScreenView(ByVal ScreenName As String, ByVal Width As Integer, ByVal Height As Integer) Implements IBridgeTrader.RecordScreenView
        If mFXBStats IsNot Nothing Then
            mFXBStats.RecordScreenView(ScreenName, Width, Height)
        End If
    End Sub

    Public Sub RecordEvent(ByVal ScreenName As String, ByVal Category As String, ByVal Action As String, ByVal Label As String, ByVal Value As Integer) Implements IBridgeTrader.RecordEvent
        If mFXBStats IsNot Nothing Then
            mFXBStats.RecordEvent(ScreenName, Category, Action, Label, Value)
        End If
    End Sub

    Public Overloads Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As Date, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As OptionStrategies, ByVal Barrier As Double) As IOptionQuote Implements IBridgeTrader.AccountOptionQuote, IBTConnector.AccountOptionQuote
        ' Nothing for CutTime lets the longer overload handle a quote without a cut time.
        Return AccountOptionQuote(AccountNumber, Symbol, ExpirationDate, Nothing, Strike, isPut, Strategy, Barrier)
    End Function

    Public Overloads Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As Date, ByVal CutTime As TimeSpan?, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As OptionStrategies, ByVal Barrier As Double) As IOptionQuote Implements IBridgeTrader.AccountOptionQuote, IBTConnector.AccountOptionQuote
        Dim ot As fxbOptionType
        If isPut Then
            ot = fxbOptionType.Put
        Else
            ot = fxbOptionType.Call_
        End If

        ' Uses _fxbRemote directly rather than PricesRemote. DirectCast needs it to be a
        ' CPricesRemote, and a Nothing field passes through as Nothing.
        Return GetOptionQuote(DirectCast(_fxbRemote, CPricesRemote), AccountNumber, Symbol, ExpirationDate, CutTime, ot, Strike, Nothing, Strategy, Barrier)
    End Function

    ''' <summary>
    ''' The constant last segment of the remoting address built in init.
    ''' </summary>
    Public Function BTRemotingURI() As String Implements IBTConnector.BTRemotingURI
        Return "BTRemoting"
    End Function

#End Region

#Region " Trading "
    Private Sub QuoteCancel(ByVal ClientOrdersID As System.Guid) Implements IBridgeTrader.QuoteCancel
        m_btRemote.QuoteCancel(ClientOrdersID)
    End Sub

    Private Sub QuoteRequest(ByVal orders As IOrders) Implements IBridgeTrader.QuoteRequest
        QuoteRequest(orders, Nothing)
    End Sub

    ''' <summary>
    ''' QuoteRequestOptions may be Nothing, as the single-argument overload passes.
    ''' </summary>
    Private Sub QuoteRequest(ByVal orders As IOrders, ByVal QuoteRequestOptions As Hashtable) Implements IBridgeTrader.QuoteRequest
        m_btRemote.QuoteRequest(orders, QuoteRequestOptions)
    End Sub
#End Region

#Region "Eventi"
#Region " Trading "
    ''' <summary>
    ''' ProcessDelegate reads the compiler-generated QuoteResponseEvent field to raise this event.
    ''' </summary>
    Private Event QuoteResponse As QuoteResponseEventHandler Implements IBridgeTrader.QuoteResponse

    ''' <summary>
    ''' Finally runs despite the Return statements, so listeners are notified even when the timing
    ''' cast or the recording throws. Timing runs from the orders' PerformanceStart to now and needs
    ''' Orders to be a COrders.
    ''' </summary>
    Friend Sub RaiseQuoteResponse(ByRef responseArgs As QuoteResponseEventArgs)
        Try
            RecordTiming("", GRAFICO, DirectCast(responseArgs.Orders, COrders).PerformanceVariable, DirectCast(responseArgs.Orders, COrders).PerformanceLabel, DirectCast(responseArgs.Orders, COrders).PerformanceStart, Date.UtcNow)
            Return
        Catch ex As Exception
            Trace("Send quote response timing", ex, LogLevel.Info)
            Return
        Finally
            ProcessDelegate(QuoteResponseEvent, New Object() {Me, responseArgs})
        End Try
    End Sub

    ''' <summary>
    ''' Raised without any timing.
    ''' </summary>
    Friend Sub RaiseQuoteRequestStatus(ByRef statusArgs As QuoteRequestStatusEventArgs)
        ProcessDelegate(QuoteRequestStatusEvent, New Object() {Me, statusArgs})
    End Sub
#End Region
#End Region
#End Region

End Class
