' Logs a user in to a site and sets up the per-user state that the rest of the class reads. Init
' calls the connector's Login to get a licence string. FetchUserInfo parses that string as XML
' into m_resourceXMLDoc and checks its session fields. Only after both succeed are report
' categories loaded and the one-argument init run. A failure on that path clears the app prefix,
' name and site URL and then raises an error. Logout, RefreshSession, SetLocale and TabURL depend
' on what Init leaves behind, and they treat a non-Nothing m_resourceXMLDoc as proof that a login
' took place.
Imports BridgeTraderInterfaces
Imports ElsymLogger

Partial Public Class CBridgeTrader
    Implements IBridgeTrader, IDisposable, IBTConnector

    ''' <summary>
    ''' Holds the parsed login response. FetchUserInfo replaces it before parsing, so a failed parse
    ''' leaves an empty document here rather than Nothing.
    ''' </summary>
    Private m_resourceXMLDoc As Xml.XmlDocument
    ''' <summary>
    ''' TabURL searches this document for a tab's id and path.
    ''' </summary>
    Private m_tabXMLDoc As Xml.XmlDocument
    Private m_siteURL As String
    ''' <summary>
    ''' Kept so RefreshSession can repeat Init with the same remoting choice.
    ''' </summary>
    Private m_ConnectToBTRemoting As Boolean
    ''' <summary>
    ''' Init overwrites this only when it gets a non-empty UserID, so a refresh that passes "" keeps
    ''' the earlier value.
    ''' </summary>
    Private m_userID As String

    Public Sub Init(ByVal url As String, _
                    ByVal AppName As String, _
                    ByVal AppPrefix As String, _
                    ByVal SessionID As String, _
                    ByVal UserID As String, _
                    ByVal Password As String, _
                    ByVal ConnectToBTRemoting As Boolean) Implements IBridgeTrader.Init

        ' Result means failure. It stays False on success and when no URL is available, and
        ' becomes True only when Login gives no licence or FetchUserInfo rejects it.
        Dim Result As Boolean
        Dim nErrNum As BridgeTraderInterfaces.BridgeTraderErrorCodes
        Dim startNow As Date
        Dim userLicense As String
        Dim errMsg As String = modBridgeTraderHelper.ERR_MSG_LOGIN

        ' The error starts as a generic login failure. Only a login exception whose message
        ' contains "urlaccept" switches it to btInvalidLogin with its own message.
        nErrNum = BridgeTraderInterfaces.BridgeTraderErrorCodes.btLoginFailed
        startNow = System.DateTime.UtcNow
        m_ConnectToBTRemoting = ConnectToBTRemoting

        If url Is Nothing Then
            url = ""
        End If

        ' The session id is logged only as asterisks.
        ReportEvent("BT.Init(" & url & ", " & AppName & ", " & AppPrefix & ", session: " & If(String.IsNullOrEmpty(SessionID), "", "****") & ", " & UserID & ")", LogLevel.VeryImportantForUsers, False)

        If Not ConnectToBTRemoting Then
            mFXBStats = Nothing
        End If

        Dispose(False)

        ' An empty URL falls back to the default for the app prefix. If that is empty too, no
        ' login is tried and Init returns without raising.
        If String.IsNullOrEmpty(url) Then
            url = DefaultSiteURL(AppPrefix)
        End If

        If UserID.Length > 0 Then
            m_userID = UserID
        End If

        If Len(url) > 0 Then
            m_siteURL = url

            Try
                ' The connector returns the licence XML as a string. Any exception is logged and
                ' treated as no licence, so it ends in the failure branch below.
                userLicense = m_BTConnector.Login(UserID, Password, SessionID)
            Catch ex As Exception
                userLicense = Nothing
                AddOneError("Error when login to site url: {0}", ex, LogLevel.VeryImportantForUsers)
                If ex.Message.ToLower.Contains("urlaccept") Then
                    errMsg = modBridgeTraderHelper.ERR_MSG_URL_NOT_ACCEPTED
                    nErrNum = BridgeTraderInterfaces.BridgeTraderErrorCodes.btInvalidLogin
                End If
            End Try

            ' Categories are built and the remoting init runs only when a licence came back and
            ' its session fields passed the check.
            If Not userLicense Is Nothing AndAlso FetchUserInfo(userLicense, AppName, AppPrefix, UserID, SessionID) Then
                Try
                    ReportEvent("About to create CReportCatCol", LogLevel.VeryImportantForUsers, False)
                    ' Failures from here to WaitForload are logged only and do not
                    ' fail Init.
                    Create_m_CategoriesIfRequired()
                Catch ex As Exception
                    AddOneError("Error when Create_m_CategoriesIfRequired", ex, LogLevel.VeryImportantForUsers)
                End Try

                Dim tstrt As DateTime
                tstrt = Date.UtcNow
                init(ConnectToBTRemoting)
                ReportEvent("ConnectToFXBDB done in BT.Init() - ms: " & Date.UtcNow.Subtract(tstrt).TotalMilliseconds & "-UserID: ", LogLevel.VeryImportantForUsers, False)

                Try
                    tstrt = Date.UtcNow
                    CType(mReportCats, CReportCatCol).WaitForload()
                    ReportEvent("CReportCatCol.DoReportCategoriesPostLogin - ms: " & Date.UtcNow.Subtract(tstrt).TotalMilliseconds & "-UserID: ", LogLevel.VeryImportantForUsers, False)
                Catch ex As Exception
                    AddOneError("DoReportCategoriesPostLogin", ex, LogLevel.VeryImportantForUsers)
                End Try
            Else
                ' Reached when Login gave Nothing or FetchUserInfo returned False.
                Result = True
            End If
        End If

        ' Runs on both success and failure. When remoting is off, mFXBStats was set to Nothing
        ' above.
        If Not mFXBStats Is Nothing Then
            mFXBStats.RefreshStatsPostLogin()
        End If

        If Result Then
            msAppPrefix = ""
            msAppName = ""
            m_siteURL = ""
            ReportEvent("Init failed in BT " & Date.UtcNow.Subtract(startNow).TotalMilliseconds & "-UserID: ", LogLevel.VeryImportantForUsers, False)
            ' Err.Raise throws here, so the closing "Init done" event is logged only on success.
            Err.Raise(nErrNum, Source:=modBridgeTraderHelper.ERR_SOURCE, Description:=errMsg, HelpFile:=Nothing, HelpContext:=Nothing)
        End If

        ReportEvent("Init done in BT " & Date.UtcNow.Subtract(startNow).TotalMilliseconds & "-UserID: ", LogLevel.VeryImportantForUsers, False)
    End Sub

    ''' <summary>
    ''' Returns True when the licence string parses as XML and passes the session check. Missing
    ''' fullname or username fields are logged but do not change the result.
    ''' </summary>
    Friend Function FetchUserInfo(ByVal s As String, _
                                  ByVal AppName As String, _
                                  ByVal AppPrefix As String, _
                                  ByVal UserID As String, _
                                  ByVal SessionID As String) As Boolean

        Dim bRes As Boolean
        Dim userName As String
        Dim userSection As Xml.XmlNode
        Dim fullName As String
        bRes = False
        ' Empty input returns False and leaves m_resourceXMLDoc untouched.
        If Len(s) <= 0 Then GoTo ExitSub
        m_resourceXMLDoc = New Xml.XmlDocument
        Try

            ' In the check below, And binds tighter than Or. It accepts a fresh login: UserID
            ' given, no SessionID, an expiration present and a returned session id longer than 5
            ' characters. It also accepts a resumed session whose returned id equals the non-empty
            ' SessionID. RefreshSession passes UserID "", so only the second form can match for
            ' it.
            m_resourceXMLDoc.LoadXml(s)

            'Check Expiration and user id and SessionID (If newly created)
            If (Len(UserID) > 0 And Len(SessionID) = 0 And Len(GetNodeText(m_resourceXMLDoc, modBridgeTraderHelper.KEY_EXPIRATION)) > 0 And Len(GetNodeText(m_resourceXMLDoc, modBridgeTraderHelper.KEY_SESSION_ID)) > 5 Or GetNodeText(m_resourceXMLDoc, modBridgeTraderHelper.KEY_SESSION_ID) = SessionID And Len(SessionID) > 0) Then
                If Len(AppPrefix) > 0 Then
                    msAppPrefix = AppPrefix
                End If
                If Len(AppName) > 0 Then
                    msAppName = AppName
                End If
            Else
                ReportEvent("FetchUserInfo step 0 done", LogLevel.VeryImportantForUsers, False)
                GoTo ExitSub
            End If

            Try
                ReportEvent("FetchUserInfo step 1 done", LogLevel.VeryImportantForUsers, False)
                ' This assumes that the root's first child holds the user fields.
                userSection = m_resourceXMLDoc.DocumentElement.ChildNodes(0)
                fullName = GetNodeText(userSection, "fullname", "")
                ' HTML-decoded so an entity-encoded name is stored as plain text.
                fullName = System.Web.HttpUtility.HtmlDecode(fullName)

                SetFullName(fullName)
            Catch ex As Exception
                AddOneError("fullname", ex, LogLevel.VeryImportantForUsers)
            End Try

            Try
                ReportEvent("FetchUserInfo step 3 done", LogLevel.VeryImportantForUsers, False)
                ' Each name field has its own Try, so a failure reading one does not stop the
                ' other.
                userSection = m_resourceXMLDoc.DocumentElement.ChildNodes(0)
                userName = GetNodeText(userSection, "username", "")
                userName = System.Web.HttpUtility.HtmlDecode(userName)

                SetUserName(userName)
            Catch ex As Exception
                AddOneError("userTab", ex, LogLevel.VeryImportantForUsers)
            End Try

            ' Set even when the name fields failed. Only a parse failure or a rejected session
            ' check leaves False.
            bRes = True
        Catch ex As Exception
            ReportEvent("Exception On FetchUserInfo", LogLevel.VeryImportantForUsers, False)
            AddOneError("FetchUserInfo", ex, LogLevel.VeryImportantForUsers)
        End Try

ExitSub:
        FetchUserInfo = bRes
    End Function

    Private Sub Create_m_CategoriesIfRequired()
        ' Builds a new collection on every call, replacing any earlier one, and loads it with this
        ' instance. Callers then call WaitForload on it.
        mReportCats = New CReportCatCol
        CType(mReportCats, CReportCatCol).LoadReports(Me)
    End Sub

    Private m_loggingOut As Boolean

    Private Sub IBridgeTrader_Logout() Implements IBridgeTrader.Logout
        ' Dispose(True) logs out as well: the call that comes back from it ends here.
        If m_loggingOut Then Return
        m_loggingOut = True
        ReportEvent("IBridgeTrader_Logout", LogLevel.VeryImportantForUsers, False)
        ' The server logoff is tried only after a login produced a response document and a site
        ' URL is set. Each call swallows its own errors, so Dispose(True) still runs.
        If Not m_resourceXMLDoc Is Nothing And Len(Me.SiteURL) > 0 Then
            Try
                m_BTConnector.Logoff()
            Catch ex As Exception
            End Try
            Try
                m_btRemote.Logout(True)
            Catch ex As Exception
            End Try
        End If

        Dispose(True)
        m_loggingOut = False
    End Sub

    Friend ReadOnly Property Stats() As CFXBStats
        Get
            Return Me.mFXBStats
        End Get
    End Property

    Private Function IBridgeTrader_MinimumAppVersion(ByVal appType As BridgeTraderInterfaces.BridgeTraderAppVersionType) As String Implements BridgeTraderInterfaces.IBridgeTrader.MinimumAppVersion
        Try
            ' UserID must convert to Integer. Any failure, including a non-numeric id, returns "".
            Return RemotingClient.Configuration.GetConfigurationString(CType(Me.UserID, Integer), Nothing, "<CONFIG_APP_ID>", "MinRequiredFxBAppVers", "")
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Sub IBridgeTrader_RefreshSession() Implements IBridgeTrader.RefreshSession
        ' Passes an empty user and password, so m_userID is kept. The new response is then
        ' accepted only if its session id equals the current SessionID. A rejection raises from
        ' Init just as a failed login does.
        Init(Me.SiteURL, AppName, Me.AppPrefix, Me.SessionID, "", "", m_ConnectToBTRemoting)
    End Sub

    Private Sub IBridgeTrader_SetLocale(ByVal Language As String, ByVal Country As String) Implements IBridgeTrader.SetLocale
        ' Categories reload only when the language or country actually changes, and only once a
        ' login document exists. The reload blocks until WaitForload returns.
        If mDefaultLocale.Country <> Country Or mDefaultLocale.Language <> Language Then
            mDefaultLocale.Country = Country
            mDefaultLocale.Language = Language
            If Not m_resourceXMLDoc Is Nothing Then
                Create_m_CategoriesIfRequired()
                CType(mReportCats, CReportCatCol).WaitForload()
            End If
        End If
    End Sub

    Private Function IBridgeTrader_TabURL(ByVal tab_id As Integer) As String Implements IBridgeTrader.TabURL
        Dim s As String
        Dim sPath As String = ""
        Dim aNode As Xml.XmlNode
        Try
            ' Finds the element whose tab-id child equals the number, then reads its path. For
            ' example, path "reports/daily" becomes "/reports/daily" appended to SiteURL. An empty
            ' path or any exception gives "".
            aNode = FindParentNodeByText(m_tabXMLDoc, modBridgeTraderHelper.KEY_TAB_ID, CStr(tab_id))
            s = GetNodeText(aNode, modBridgeTraderHelper.KEY_TAB_PATH, "")
            If Len(s) > 0 Then
                If Not (Left(s, 1) = "/") Then
                    s = "/" + s
                End If
                sPath = Me.SiteURL + s
            End If
        Catch ex As Exception
            sPath = ""
        End Try
        Return sPath
    End Function
End Class
