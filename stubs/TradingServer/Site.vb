Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports BridgeTraderInterfaces

''' <summary>
''' Stand-in trading server (stubs/TradingServer), not the product's server: the trading site's
''' pages over HTTP on 127.0.0.1, as 002's CBridgeTrader.GetWebPage asks for them. A page is named
''' after the page marker in the path; a GET carries its query after the query marker, a POST in
''' its body; the client's time stamp ends the query. These markers are the placeholder names of
''' [Module] (000), the same the client uses. A reply starting with "&lt;error" is an error page.
''' </summary>
Public Class Site

    Private ReadOnly _trading As Trading
    Private ReadOnly _listener As New HttpListener
    ''' <summary>Reports made and not yet asked for again, by their request.</summary>
    Private ReadOnly _prepared As New Dictionary(Of String, String)

    Public Sub New(trading As Trading, port As Integer)
        _trading = trading
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _listener.Start()
        Dim loop_ As New Thread(
            Sub()
                Do
                    Dim context As HttpListenerContext = _listener.GetContext()
                    ThreadPool.QueueUserWorkItem(Sub() Serve(context))
                Loop
            End Sub) With {.IsBackground = True}
        loop_.Start()
    End Sub

    Private Sub Serve(context As HttpListenerContext)
        Dim reply As String
        Try
            Dim url As String = context.Request.RawUrl
            Dim pageMarker As String = t(Of String)(3583909470UI), queryMarker As String = u(Of String)(3023792930UI)
            Dim page As String = url.Substring(url.IndexOf(pageMarker, StringComparison.Ordinal) + pageMarker.Length)
            Dim query As String = ""
            If page.Contains(queryMarker) Then
                query = page.Substring(page.IndexOf(queryMarker, StringComparison.Ordinal) + queryMarker.Length)
                page = page.Substring(0, page.IndexOf(queryMarker, StringComparison.Ordinal))
            End If
            If context.Request.HasEntityBody Then
                Using body As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                    query = body.ReadToEnd()
                End Using
            End If
            reply = Answer(page, WithoutStamp(query), "http://" & context.Request.Url.Authority & "/")
        Catch ex As Exception
            reply = Trading.ErrorPage(ex.Message)
        End Try
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply)
        context.Response.ContentType = If(reply.StartsWith("<html"), "text/html", "text/xml") & "; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ''' <summary>The query without the time stamp the client adds (with its separator, when there is a query).</summary>
    Private Shared Function WithoutStamp(query As String) As String
        Dim stamp As Integer = query.LastIndexOf(u(Of String)(477287UI), StringComparison.Ordinal)
        If stamp >= 0 Then query = query.Substring(0, stamp)
        Dim separator As String = x(Of String)(3217533311UI)
        If query.EndsWith(separator, StringComparison.Ordinal) Then query = query.Substring(0, query.Length - separator.Length)
        Return query
    End Function

    Private Shared Function Form(query As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair As String In query.Split("&"c)
            Dim equals As Integer = pair.IndexOf("="c)
            If equals > 0 Then result(pair.Substring(0, equals)) = WebUtility.UrlDecode(pair.Substring(equals + 1))
        Next
        Return result
    End Function

    Private Function Answer(page As String, query As String, host As String) As String
        Dim values As Dictionary(Of String, String) = Form(query)
        Select Case page
            Case modBridgeTraderHelper.LOGIN_SU
                Return _trading.Login(values, host)
            Case modBridgeTraderHelper.VERSION_SU
                Return _trading.Version()
            Case modBridgeTraderHelper.LOCALES_SU
                Return _trading.Locales()
            Case modBridgeTraderHelper.PagePerson
                Dim session As String = _trading.SessionAtStart(query)
                If session Is Nothing Then Return Trading.ErrorPage("expired_session")
                Return _trading.Person(query.Substring(session.Length))
        End Select
        Dim sessionId As String = Nothing
        If Not values.TryGetValue("sessionid", sessionId) AndAlso Not values.TryGetValue("Session", sessionId) OrElse Not _trading.IsSession(sessionId) Then
            Return Trading.ErrorPage("expired_session")
        End If
        Select Case page
            Case modBridgeTraderHelper.LOGOFF_SU
                _trading.Logoff(sessionId)
                Return "<logoff />"
            Case modBridgeTraderHelper.TABPRIVS_SU
                Return _trading.TabPrivileges()
            Case modBridgeTraderHelper.REPORTS_SU
                Return _trading.ReportList()
            Case CBTAccount.POSITIONS_SU
                Dim from As Date = Date.MinValue
                If values.ContainsKey("from") Then from = Date.ParseExact(values("from"), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
                Return _trading.Positions(values("account"), values.ContainsKey("closed"), from, If(values.ContainsKey("coverage"), CType([Enum].Parse(GetType(BridgeTraderReportCoverages), values("coverage")), BridgeTraderReportCoverages), BridgeTraderReportCoverages.CoverageForwardClosedAll))
            Case "updateroute"
                Return _trading.UpdateRoute(values("lpid"), values("enabled"))
            Case modBridgeTraderHelper.RespondReportInfoCommand
                Return Report(query, Form(query.Split("?"c)(0)))
        End Select
        Return Trading.ErrorPage("No page " & page)
    End Function

    ''' <summary>
    ''' A report comes in two pages, as the reports screen takes it (ready again once a page of
    ''' another title follows the first): the request makes the report and answers a page saying it
    ''' is being prepared, which asks for itself again; that request, the same with the browser's
    ''' unique id after "?", gets the report. The report's day is today when the query names none.
    ''' </summary>
    Private Function Report(query As String, values As Dictionary(Of String, String)) As String
        Dim name As String = values("requestName")
        SyncLock _prepared
            Dim html As String = Nothing
            If _prepared.TryGetValue(query, html) AndAlso _prepared.Remove(query) Then Return html
            Dim day As Date = Date.UtcNow.Date
            If values.ContainsKey("ReportYear") Then day = New Date(CInt(values("ReportYear")), CInt(values("ReportMonth")), CInt(values("ReportDay")))
            _prepared(query) = _trading.ReportHtml(name, If(values.ContainsKey("PersonNbr"), values("PersonNbr"), ""), day, If(values.ContainsKey("coverage"), values("coverage"), ""))
        End SyncLock
        Return <html><head><title>Preparing <%= name %></title><meta http-equiv="refresh" content="0"/></head>
                   <body><h1><%= name %></h1><p>The report is being prepared.</p></body></html>.ToString()
    End Function

End Class
