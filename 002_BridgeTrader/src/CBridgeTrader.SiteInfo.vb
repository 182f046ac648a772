' The partial class serves site settings through private IBridgeTrader members. Most are read from
' the resource XML document in m_resourceXMLDoc, and the rest (timeouts, locales, report
' categories, server version) are held in fields. It also creates the prices remote from the two
' configured pricing servers, looks up symbols through the connector, lists customer person
' numbers from the remoting client's account table, fetches persons as pages, and sends both login
' forms through LoginAs to Init. Settings-backed properties re-read the document on every access,
' so they reflect its current content. The prices remote is created once and cached in _fxbRemote,
' so PricesRemote stays Nothing until ConfigureFxBRemote has succeeded.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Xml

Partial Public Class CBridgeTrader
    Implements IBridgeTrader, IDisposable, IBTConnector

#Region "Declarations"
    ''' <summary>
    ''' Set to True only by the password login, after LoginAs returns without throwing;
    ''' LoginWithSession leaves it unchanged.
    ''' </summary>
    Private _isLoggedIn As Boolean
    ''' <summary>
    ''' Backing value for TimeoutReports, kept apart from the general Timeout held in
    ''' nTimeoutMilliSec.
    ''' </summary>
    Private _timeoutReports As Integer
    ''' <summary>
    ''' The supported locales
    ''' </summary>
    Private _fxbRemote As IFxBPricesRemote2
#End Region

#Region "IBridgeTraderstuff"
#Region "Properties"
    Private ReadOnly Property ChatSupportID() As String Implements IBridgeTrader.ChatSupportID
        Get
            ' Re-read from the resource document on each access rather than cached.
            Return GetNodeText(m_resourceXMLDoc, PathChatSupportID)
        End Get
    End Property

    Private ReadOnly Property PricingServers() As String() Implements IBridgeTrader.PricingServers
        Get
            ' The array starts with one slot, so it has length 1 even when neither server is
            ' configured, and that slot then stays Nothing.
            Dim servers(0) As String

            Dim server As String = GetNodeText(m_resourceXMLDoc, PathPricingServer1)
            If Len(server) > 0 Then
                servers(0) = server
            End If
            server = GetNodeText(m_resourceXMLDoc, PathPricingServer2)
            If Len(server) > 0 Then
                ' Len of Nothing is 0, so this tells whether server 1 filled slot 0. For example,
                ' with server 1 empty and server 2 set, the result is a one-element array holding
                ' server 2; with both set, it has two elements in configured order.
                If Len(servers(0)) > 0 Then
                    ReDim Preserve servers(1)
                    servers(1) = server
                Else
                    servers(0) = server
                End If
            End If
            Return servers
        End Get
    End Property

    ''' <summary>
    ''' Returns all reportCategories which are stored in the settings object, 
    ''' which means the most recent reportCategories
    ''' </summary>
    Private ReadOnly Property ReportCategories() As IReportCategoryCollection Implements IBridgeTrader.ReportCategories
        Get
            ' Returns the instance held in mReportCats as it is, not a copy built here.
            Return mReportCats
        End Get
    End Property

    Private ReadOnly Property ServerVersion() As String Implements IBridgeTrader.ServerVersion
        Get
            Return m_vServerVersion
        End Get
    End Property

    Private ReadOnly Property SessionID() As String Implements IBridgeTrader.SessionID
        Get
            Return GetNodeText(m_resourceXMLDoc, PathSessionID)
        End Get
    End Property

    Private ReadOnly Property SiteName() As String Implements IBridgeTrader.SiteName
        Get
            Return GetNodeText(m_resourceXMLDoc, PathSiteName)
        End Get
    End Property

    Private ReadOnly Property SiteURL() As String Implements IBridgeTrader.SiteURL
        Get
            ' Re-read from the settings on every call, so a later change to the document takes
            ' effect immediately.
            Dim sURL As String = GetNodeText(m_resourceXMLDoc, PathSiteURL)
            ' An empty setting falls back to the URL held in the m_siteURL field.
            If Len(sURL) = 0 Then
                sURL = Me.m_siteURL
            Else
                If Right(sURL, 1) = "" Then
                    sURL = Left(sURL, Len(sURL) - 1)
                End If
            End If

            Return sURL
        End Get
    End Property

    ''' <summary>
    ''' gets the supported locales
    ''' </summary>
    Private ReadOnly Property SupportedLocales() As IBridgeTraderLocale() Implements IBridgeTrader.SupportedLocales
        Get
            Return Me.mColLocales
        End Get
    End Property

    ''' <summary>
    ''' Value in milliseconds, passed to GetWebPage by GetPage for every page request.
    ''' </summary>
    Private Property Timeout() As Integer Implements IBridgeTrader.Timeout
        Get
            Return nTimeoutMilliSec
        End Get
        Set(ByVal value As Integer)
            nTimeoutMilliSec = value
        End Set
    End Property

    Private Property TimeoutReports() As Integer Implements IBridgeTrader.TimeoutReports
        Get
            Return Me._timeoutReports
        End Get
        Set(ByVal value As Integer)
            Me._timeoutReports = value
        End Set
    End Property

    Private ReadOnly Property TraderType As BridgeTraderTraderTypes Implements IBridgeTrader.TraderType
        Get
            ' A missing or unreadable node gives the default 0, which is cast to the enum as it
            ' is.
            Return CType(GetNodeInteger(m_resourceXMLDoc, PathTraderType, 0), BridgeTraderTraderTypes)
        End Get
    End Property

    Private ReadOnly Property UseExchangeRate() As Boolean Implements IBridgeTrader.UseExchangeRate
        Get
            ' Defaults to False when the node is absent.
            Return GetNodeBoolean(m_resourceXMLDoc, PathUseExchangeRate, False)
        End Get
    End Property

    Private ReadOnly Property UserID() As String Implements IBridgeTrader.UserID
        Get
            Return GetNodeText(m_resourceXMLDoc, PathUserID)
        End Get
    End Property

    Private ReadOnly Property OptionsWorksURL() As String Implements IBridgeTrader.OptionsWorksURL
        Get
            Return GetNodeText(m_resourceXMLDoc, PathOptionsWorksURL)
        End Get
    End Property

    Private ReadOnly Property OptionsWorksName() As String Implements IBridgeTrader.OptionsWorksName
        Get
            Return GetNodeText(m_resourceXMLDoc, PathOptionsWorksName)
        End Get
    End Property
#End Region
#End Region

#Region "Property FxBremote"
    ''' <summary>
    ''' Gets the fxbprices Remote
    ''' </summary>
    Friend ReadOnly Property PricesRemote() As IFxBPricesRemote2
        Get
            ' Nothing until ConfigureFxBRemote has created the remote, which needs at least one
            ' pricing server in the settings.
            Return Me._fxbRemote
        End Get
    End Property
#End Region

#Region "property Symbols"
    ''' <summary>
    ''' Access to the symbols
    ''' </summary>
    ''' <param name="s"></param>
    Default Friend ReadOnly Property SymbolLongName(ByVal s As String) As String
        Get
            ' Any failure is rethrown as a new exception with the original as inner exception.
            ' This includes the NullReferenceException raised when Symbols returns Nothing.
            Try
                Return Me.Symbols(s).SymbolLongName
            Catch ex As Exception
                Throw New Exception(String.Format("", s), ex)
            End Try
        End Get
    End Property

    Friend ReadOnly Property Symbols(ByVal s As String) As ISymbol
        Get
            Dim allSymbols As ISymbolCollection
            Try
                ' The full collection is fetched again on every lookup, and connector errors are
                ' wrapped with the original kept as inner exception.
                allSymbols = Me.m_btConnector.GetAllSymbols()
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
            If allSymbols Is Nothing Then
                Return Nothing
            End If

            Dim id As Integer
            ' A numeric key is first matched against symbol IDs, scanning indices 1 to Count. For
            ' example, "42" returns the symbol whose ID is 42. If none matches, or the key is not
            ' numeric, the lookup falls back to the collection's string indexer.
            If Int32.TryParse(s, id) Then
                For i As Integer = 1 To allSymbols.Count()
                    If allSymbols(i).ID = id Then
                        Return allSymbols(i)
                    End If
                Next
            End If
            Return allSymbols(s)
        End Get
    End Property
#End Region

#Region "ConfigureFxBRemote"
    ''' <summary>
    ''' Configures the fxbremote and returns it
    ''' </summary>
    Private Function IBridgeTrader_ConfigureFxBRemote() As IFxBPricesRemote2 Implements IBridgeTrader.ConfigureFxBRemote
        ' Creation happens only while the field is Nothing. If neither server is configured,
        ' Nothing is returned, and the next call tries again.
        If Me._fxbRemote Is Nothing Then
            If Len(GetNodeText(m_resourceXMLDoc, PathPricingServer1)) > 0 Or Len(GetNodeText(m_resourceXMLDoc, PathPricingServer2)) > 0 Then
                Dim servers As List(Of Uri) = Me.getPricingServers()
                ' Receives the server list from getPricingServers, this instance and Calendar; the
                ' result is cached in _fxbRemote for all later calls.
                Me._fxbRemote = New FxBPrices.CPricesRemote(servers, 300000, Me, Me.Calendar)
                ' Applies the spread setting and logger to the new remote before it is returned.
                IBridgeTrader_ConfigureFxBRemoteByRef(Me._fxbRemote)
            End If
        End If
        Return Me._fxbRemote
    End Function

    Public Function getPricingServers() As List(Of Uri)
        ' Each server is joined with its port and kept only if Uri.TryCreate accepts the result as
        ' an absolute URI. The list can therefore hold zero, one or two entries, in server 1 then
        ' server 2 order.
        Dim server1 As String = GetNodeText(m_resourceXMLDoc, PathPricingServer1)
        Dim server2 As String = GetNodeText(m_resourceXMLDoc, PathPricingServer2)
        Dim port1 As String = GetNodeText(m_resourceXMLDoc, PathPricingPort1)
        Dim port2 As String = GetNodeText(m_resourceXMLDoc, PathPricingPort2)
        Dim sc As New List(Of Uri)

        Dim s As Uri = Nothing
        If Uri.TryCreate("" & server1 & "" & port1 & "", UriKind.Absolute, s) Then
            sc.Add(s)
        End If
        ' Cleared so a failed second parse cannot leave the first Uri in s.
        s = Nothing
        If Uri.TryCreate("" & server2 & "" & port2 & "", UriKind.Absolute, s) Then
            sc.Add(s)
        End If
        Return sc
    End Function

    ''' <summary>
    ''' configures the fxbremote
    ''' </summary>
    ''' <param name="FxBRemote"></param>
    Private Sub IBridgeTrader_ConfigureFxBRemoteByRef(ByRef FxBRemote As IFxBPricesRemote2) Implements IBridgeTrader.ConfigureFxBRemoteByRef
        ' Stored on the instance even when FxBRemote is Nothing, so the setting is refreshed on
        ' every call.
        _asisms = GetNodeBoolean(m_resourceXMLDoc, PathAskAboveBidIsMinimumSpread, False)
        If FxBRemote IsNot Nothing Then
            ' Both casts require the passed object to be a CPricesRemote and an FxBRemotingClient;
            ' any other implementation raises InvalidCastException here.
            CType(FxBRemote, FxBPrices.CPricesRemote).AskAboveBidIsMinimumSpread = Me._asisms
            CType(FxBRemote, FxBRemotingClient.FxBRemotingClient).ExternalLogger = Me.m_Logger
        End If
    End Sub
#End Region

#Region "customers"
    ''' <summary>
    ''' Returns a list of customer numbers, if an office number is given only those of this office
    ''' </summary>
    ''' <returns>lists of person numbers which i'm allowed to view</returns>
    Private Function IBridgeTrader_CustomerList(ByVal OfficeNumber As String) As String() Implements IBridgeTrader.CustomerList
        ' Values of the account table are cast to accountInfoStruct; its keys are not used.
        Dim accounts As Hashtable = CType(Me.RemotingClient, IAccountInfoList).GetAccounts()
        Dim l As New SortedList(Of Integer, Integer)
        Dim os As Integer

        If accounts IsNot Nothing Then
            If Not String.IsNullOrEmpty(OfficeNumber) Then
                ' A non-numeric office number becomes -99, and the filter below then keeps only
                ' accounts whose office number equals -99.
                If Not Int32.TryParse(OfficeNumber, os) Then
                    os = -99
                End If
            End If
            For Each accountEntry As DictionaryEntry In accounts
                Dim account As accountInfoStruct = CType(accountEntry.Value, accountInfoStruct)
                If Not String.IsNullOrEmpty(OfficeNumber) Then
                    If account.OfficeNumber <> os Then
                        Continue For
                    End If
                End If

                ' Only person types 1 and 2 are kept. Keying the SortedList by person number
                ' removes duplicates and sorts ascending; for example, the numbers 7, 3, 7 give
                ' "3", "7".
                If account.PersonType = 1 Then
                    l(account.PersonNumber) = account.PersonNumber
                End If
                If account.PersonType = 2 Then
                    l(account.PersonNumber) = account.PersonNumber
                End If
            Next
        End If
        ' When the account table is Nothing, the list stays empty and an empty array is returned.
        Dim a() As Integer = l.Values.ToArray
        Return (From size As Integer In a Select CStr(size)).ToArray
    End Function

    ''' <summary>
    ''' Returns a new CBTPerson 
    ''' </summary>
    ''' <param name="personNumber"></param>
    ''' <returns>A new person with the number supplied</returns>
    Private Function IBridgeTrader_GetPerson(ByVal personNumber As String) As IBridgeTraderPerson Implements IBridgeTrader.GetPerson
        Dim person As New CBTPerson
        ' The connector returns the person as XML, which fills a fresh CBTPerson, so every call
        ' builds a new object.
        Dim xml As String = Me.m_btConnector.GetPerson(personNumber)
        person.Deserialize(xml)
        Return person
    End Function

    Private Function IBTConnector_GetPerson(ByVal s As String) As String Implements IBTConnector.GetPerson
        ' The query combines the SessionID currently in the settings with the requested person
        ' number, and the page text is returned unparsed.
        Return Me.IBridgeTrader_GetPage(PagePerson, String.Concat("", Me.SessionID, "", s))
    End Function
#End Region

#Region "Login"
    Private Function IBridgeTrader_GetPage(ByVal URI As String, ByVal queryString As String) As String Implements IBridgeTrader.GetPage
        ' Always a GET against SiteURL, using the current Timeout value.
        Return Me.GetWebPage(Me.SiteURL, URI, queryString, btlGetPost.btlGet, Me.Timeout, "", True)
    End Function

    ''' <summary>
    ''' Forces a new login
    ''' </summary>
    ''' <param name="AppName"></param>
    ''' <param name="UserID"></param>
    ''' <param name="Password"></param>
    ''' <remarks>Throws an exception on error</remarks>
    Private Sub IBridgeTrader_Login(ByVal AppName As String, ByVal UserID As String, ByVal Password As String) Implements IBridgeTrader.Login
        ' If LoginAs throws, the exception propagates before the flag is set.
        LoginAs(AppName, String.Empty, UserID, Password)
        Me._isLoggedIn = True
    End Sub

    ''' <summary>
    ''' Logs in using a valid sessionID
    ''' </summary>
    ''' <param name="AppName">the appname to use</param>
    ''' <param name="SessionID">a valid SessionID for this AppName</param>
    Private Sub IBridgeTrader_LoginWithSession(ByVal AppName As String, ByVal SessionID As String) Implements IBridgeTrader.LoginWithSession
        ' The session form passes empty credentials, the reverse of the password form, which
        ' passes an empty session ID; both reach Init through LoginAs.
        Me.LoginAs(AppName, SessionID, String.Empty, String.Empty)
    End Sub

    Private Function GetPosiLogin(ByVal AppName As String) As String
        Dim sr As String = AppName
        If AppName.ToLower.EndsWith("") Then
            sr = Left(AppName, AppName.Length - "".Length)
        End If
        Return sr
    End Function

    Private Sub LoginAs(ByVal AppName As String, ByVal SessionID As String, ByVal UserID As String, ByVal Password As String)
        ' Init receives AppName as given and also as returned by GetPosiLogin, along with the
        ' session or the credentials.
        Init("", AppName, GetPosiLogin(AppName), SessionID, UserID, Password, True)
    End Sub
#End Region

End Class
