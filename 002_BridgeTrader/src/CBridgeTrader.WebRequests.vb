' Sends HTTP GET or POST requests for the bridge trader and rebuilds the locale list from an XML
' string. The shared GetWebPage builds the URL, Referer header, query string and cookies, then
' starts an asynchronous request. It hands btl's GetResponseCallback a CQuoteRequest as state and
' polls that object until it reports completion or the timeout passes. The CBridgeTrader passed in
' supplies the user agent, the current locale, logging and timing, and failures are raised as
' numbered errors with ERR_SOURCE. The private instance overload just passes Me, and
' RefreshLocales fills mColLocales, which other members of the class read.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Xml
Imports ElsymLogger
Imports FxBPrices.FxBPricesLib
Imports System.Threading
Imports Newtonsoft.Json

Partial Public Class CBridgeTrader
    Implements IBridgeTrader
    Implements IDisposable
    Implements IBTConnector

#Region "Private variables"

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Rebuilds mColLocales with one entry per child element of the XML root, in document order.
    ''' For three children, the array is ReDim'd to (0), then preserved up to (1) and (2), giving
    ''' three entries. An empty root leaves the previous array untouched.
    ''' </summary>
    Private Sub RefreshLocales(ByVal s As String)
        Dim lngIdx As Short
        Dim xmlNode1 As XmlNode
        Dim objLocale As IBridgeTraderLocale
        Dim strLanguage As String

        Dim xmlDoc As New XmlDocument()
        Try
            ' If no locale is specified, get them all from the server
            If Len(s) = 0 Then
                s = m_btconnector.Locales
            End If

            ' Load the XML document
            xmlDoc.LoadXml(s)

            ' Loop through the XML tree
            For Each xmlNode1 In xmlDoc.DocumentElement.ChildNodes
                ' Add new locale to array
                If lngIdx = 0 Then
                    ReDim mColLocales(0)
                Else
                    ReDim Preserve mColLocales(lngIdx)
                End If

                ' Create new locale object
                objLocale = New CLocale

                ' Read country and language
                objLocale.Country = GetNodeText(xmlNode1, XML_COUNTRY, "")
                strLanguage = GetNodeText(xmlNode1, XML_LANGUAGE, "")
                ' Only an exact match of one specific language value is swapped for a different
                ' value. Every other language is stored as read.
                If strLanguage = [Module].v(Of String)(1809814712UI) Then
                    strLanguage = [Module].w(Of String)(2785329838UI)
                End If
                objLocale.Language = strLanguage

                mColLocales(lngIdx) = objLocale
                lngIdx = lngIdx + 1
            Next
        Catch ex As Exception
            ' The failure is logged but not rethrown, so callers carry on with whatever
            ' mColLocales already holds, which may be partly rebuilt.
            LogException([Module].x(Of String)(3695756876UI), ex, LogLevel.Critical)
        End Try
    End Sub
#End Region

    Public Function GetUserAgent() As String
        ' A Static local in an instance method is kept per CBridgeTrader instance, so the string
        ' is built once per instance and then reused.
        Static s_UserAgent As String = ""
        Dim fv As FileVersionInfo

        If s_UserAgent.Length = 0 Then
            fv = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' The string joins fixed text fragments with the executing assembly's file version and
            ' the OS major, minor and full version numbers. The next line appends the assembly
            ' name and ExeVersion.
            s_UserAgent = [Module].w(Of String)(622403241UI) & fv.FileVersion & [Module].u(Of String)(2114055730UI) & Environment.OSVersion.Version.Major & [Module].w(Of String)(1092302454UI) & Environment.OSVersion.Version.Minor & [Module].w(Of String)(3884914417UI) & Environment.OSVersion.Version.ToString & [Module].x(Of String)(566632984UI)

            s_UserAgent = s_UserAgent & [Module].x(Of String)(458052341UI) & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & [Module].v(Of String)(1326995410UI) & ExeVersion.ToString
        End If

        Return s_UserAgent
    End Function

    Private Function GetWebPage(ByVal siteURL As String, ByVal URI As String, ByVal queryString As String, ByVal method As btlGetPost, ByVal lngTimeout_ms As Integer, Optional ByRef siteURLOutput As String = "", Optional ByVal isBTServer As Boolean = True) As String
        'This function allows to query/post data at a remote web address that does not expose SOAP interfaces
        Return GetWebPage(Me, siteURL, URI, queryString, method, lngTimeout_ms, siteURLOutput, isBTServer)
    End Function

    ''' <summary>
    ''' btl is used only for its user agent, locale, callback, logging and timing. On success, the
    ''' ByRef siteURLOutput is overwritten with the scheme and host of the address that actually
    ''' answered.
    ''' </summary>
    Public Shared Function GetWebPage(ByRef btl As CBridgeTrader, ByVal siteURL As String, ByVal URI As String, ByVal queryString As String, ByVal method As btlGetPost, ByVal lngTimeout_ms As Integer, Optional ByRef siteURLOutput As String = "", Optional ByVal isBTServer As Boolean = True) As String
        'This function allows to query/post data at a remote web address that does not expose SOAP interfaces

        Dim strFullRelativeURL As String
        Dim myHttpWebRequest As System.Net.HttpWebRequest
        Dim strResponseString As String
        Dim objResult As CQuoteRequest
        Dim dateStart As Date
        Dim dateEnd As Date
        Dim tsDiff As TimeSpan
        Dim lngDuration As Integer
        Dim dateNow As DateTime = Now
        Dim strPath As String
        Dim strError As String

#Region "Handle page post vs. get logic"
        strResponseString = ""
        strPath = ""
        strError = ""

        ' This makes sure URI starts with a fixed separator, so joining it to siteURL never runs
        ' the two parts together.
        If Left(URI, 1) <> [Module].t(Of String)(3583909470UI) Then
            URI = [Module].t(Of String)(3583909470UI) & URI
        End If
        strFullRelativeURL = siteURL & URI

        System.Net.ServicePointManager.Expect100Continue = True
        ' When the full URL starts with one of two prefixes, strPath gets the rest of the URL
        ' after that prefix and strError gets a fixed string. Together they form the Referer
        ' header. If neither prefix matches, both stay empty.
        If Left(strFullRelativeURL, Len([Module].v(Of String)(3345516348UI))) = [Module].u(Of String)(799737404UI) Then
            strPath = Right(strFullRelativeURL, Len(strFullRelativeURL) - Len([Module].x(Of String)(133633364UI)))
            strError = [Module].t(Of String)(1913074560UI)
            ' This changes the process-wide ServicePointManager. It adds TLS 1.2 to the protocols
            ' for every later connection, not just this request.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or System.Net.SecurityProtocolType.Tls12
        ElseIf Left(strFullRelativeURL, Len([Module].t(Of String)(1080840633UI))) = [Module].v(Of String)(3237517505UI) Then
            strPath = Right(strFullRelativeURL, Len(strFullRelativeURL) - Len([Module].x(Of String)(2704410367UI)))
            strError = [Module].v(Of String)(3237517505UI)
        End If

        ' When the marker is present, strPath is cut just before the first occurrence of a marker
        ' string.
        If InStr(strPath, [Module].u(Of String)(661835250UI)) > 0 Then
            strPath = Left(strPath, InStr(strPath, [Module].x(Of String)(1705298846UI)) - 1)
        End If

        If isBTServer Then
            ' The separator is added only when parameters already exist, so the query never starts
            ' with it.
            If Len(queryString) > 0 Then
                queryString &= [Module].x(Of String)(3217533311UI)
            End If
            ' This appends the whole milliseconds since the fixed epoch in the code, with the
            ' fraction floored away (for example, 2500.7 becomes 2500). Successive BT server
            ' requests therefore carry different query strings.
            queryString = queryString & [Module].u(Of String)(477287UI) & CStr(CLng(Math.Floor(DateTime.UtcNow.Subtract(New DateTime(2000, 1, 1)).TotalMilliseconds)))
        End If

        If method = btlGetPost.btlGET Then
            ' Only GET puts the query string in the URL; POST sends it as the request body below.
            strFullRelativeURL = strFullRelativeURL & [Module].u(Of String)(3023792930UI) & queryString
        End If
#End Region

        ' Create a network request to the server
        myHttpWebRequest = DirectCast(System.Net.WebRequest.Create(strFullRelativeURL), System.Net.HttpWebRequest)
        myHttpWebRequest.UserAgent = btl.GetUserAgent
        myHttpWebRequest.Referer = strError & strPath
        ' HttpWebRequest.Timeout does not govern BeginGetResponse, so the polling loop below
        ' enforces lngTimeout_ms itself.
        myHttpWebRequest.Timeout = lngTimeout_ms

#Region "Set cookies"
        If isBTServer Then
            ' Locale cookies are sent only to the BT server. They are scoped to the request's own
            ' address: the hidden path and strPath (empty when neither prefix matched) form no
            ' cookie the container takes.
            myHttpWebRequest.CookieContainer = New System.Net.CookieContainer()
            myHttpWebRequest.CookieContainer.Add(myHttpWebRequest.RequestUri, New System.Net.Cookie([Module].x(Of String)(3673784792UI), DirectCast(btl, IBridgeTrader).CurrentLocale.Language))
            myHttpWebRequest.CookieContainer.Add(myHttpWebRequest.RequestUri, New System.Net.Cookie([Module].w(Of String)(1654859361UI), DirectCast(btl, IBridgeTrader).CurrentLocale.Country))
        End If
#End Region

        ' Set operation
        If method = btlGetPost.btlGET Then
            myHttpWebRequest.Method = [Module].v(Of String)(3242599898UI)
            myHttpWebRequest.ContentType = [Module].t(Of String)(1821458972UI)
        Else
            myHttpWebRequest.Method = [Module].u(Of String)(337248003UI)
            ' ContentLength is counted in UTF-8 bytes. This matches what a StreamWriter on a
            ' Stream writes by default, which is UTF-8 without a byte-order mark.
            myHttpWebRequest.ContentLength = System.Text.Encoding.UTF8.GetByteCount(queryString)
            myHttpWebRequest.ContentType = [Module].x(Of String)(769544023UI)
            Dim streamPost As IO.StreamWriter = Nothing

            Try
                streamPost = New IO.StreamWriter(myHttpWebRequest.GetRequestStream)
                streamPost.Write(queryString)
            Catch ex As Exception
                btl.LogException([Module].v(Of String)(3348904610UI), ex, LogLevel.Critical)
                ' A write failure is logged and raised as a communication error. The Finally block
                ' still closes the writer, and closing it is what ends the request body.
                Err.Raise(vbObjectError + 10001, ERR_SOURCE, ERR_COMMUNICATION)
            Finally
                If Not streamPost Is Nothing Then
                    streamPost.Close()
                End If
            End Try
        End If

        ' Send request to server
        objResult = New CQuoteRequest()
        ' The rest of this method reads Completed, RequestData, RequestError and StatusCode from
        ' this same object.
        objResult.Request = myHttpWebRequest
        ' The reply is awaited on this thread below, so it must not be handed to this thread's
        ' synchronization context (a window's, under Mono), which would wait for this thread.
        Dim context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            myHttpWebRequest.BeginGetResponse(AddressOf btl.GetResponseCallback, objResult)
        Finally
            ' The Finally block restores the caller's context even if BeginGetResponse throws.
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try

        ' Wait for processing
        dateStart = Now
        ' This checks every 5 ms. When the timeout passes, the loop exits whether or not the reply
        ' has arrived, and the request is not aborted here.
        While Not objResult.Completed And Now.Subtract(dateStart).TotalMilliseconds <= lngTimeout_ms
            Threading.Thread.Sleep(5)
        End While

        ' Count time
        Try
            ' If RequestData is Nothing, this call throws, and the Catch below decides whether
            ' that becomes an error.
            strResponseString = objResult.RequestData.ToString

            dateEnd = Now
            ' The duration is measured from dateNow, taken on entry, so it includes building and
            ' posting the request as well as the wait.
            tsDiff = dateEnd.Subtract(dateNow)
            lngDuration = CInt(tsDiff.TotalMilliseconds)

            ' This logs the value of siteURLOutput passed in by the caller, before it is
            ' overwritten below.
            btl.LogMessage([Module].w(Of String)(3915800315UI) & siteURLOutput, LogLevel.Critical, False)
            btl.LogMessage([Module].x(Of String)(1291711756UI) & Len(strResponseString) & [Module].w(Of String)(1252088607UI) & CStr(lngDuration) & [Module].x(Of String)(3666019780UI), LogLevel.Critical, False)

            If siteURL <> siteURLOutput Then
                ' We are in a different domain - we have been forwarded
            End If

            siteURLOutput = myHttpWebRequest.Address.Scheme & System.Uri.SchemeDelimiter & myHttpWebRequest.Address.Host ' We just write the DOMAIN here
            btl.RecordTiming("", [Module].w(Of String)(885560414UI), method.ToString, URI, lngDuration)
        Catch ex As Exception
            ' When the callback recorded an error, the exception is swallowed here so the
            ' RequestError checks below report that error instead.
            If objResult.RequestError Is Nothing Then
                btl.LogException([Module].v(Of String)(1475653397UI), ex, LogLevel.Critical)
                btl.RecordException("", ex.Message, False)
                Err.Raise(vbObjectError + 10001, ERR_SOURCE, ERR_COMMUNICATION)
            End If
        End Try

        ' A 404 is recorded and logged but not raised, so the method returns whatever text was
        ' read, possibly an empty string. Any other recorded error is raised with its message
        ' appended.
        If Not objResult.RequestError Is Nothing AndAlso objResult.StatusCode <> System.Net.HttpStatusCode.NotFound Then
            btl.LogException([Module].w(Of String)(2351673186UI) & objResult.StatusCode.ToString & [Module].v(Of String)(1808120581UI), objResult.RequestError, LogLevel.Critical)
            btl.RecordException("", objResult.RequestError.Message, False)
            Err.Raise(vbObjectError + 10001, ERR_SOURCE, ERR_COMMUNICATION & [Module].v(Of String)(3569984689UI) & objResult.RequestError.Message)
        ElseIf Not objResult.RequestError Is Nothing Then
            btl.RecordException("", objResult.RequestError.Message, False)
            btl.LogException([Module].w(Of String)(787546057UI), objResult.RequestError, LogLevel.Critical)
        End If

        ' Leading whitespace is ignored. A reply whose text begins with ERROR_PAGE_PREFIX is
        ' treated as an error page and raised as unparsable, even when the request itself
        ' succeeded.
        If Left(strResponseString.Trim, Len(ERROR_PAGE_PREFIX)) = ERROR_PAGE_PREFIX Then
            btl.LogMessage([Module].w(Of String)(849317853UI), LogLevel.Critical, False)
            Err.Raise(vbObjectError + 10003, ERR_SOURCE, ERR_UNPARSABLE_RESULT)
        End If

        'Success
        Return strResponseString
    End Function

End Class
