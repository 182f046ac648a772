Imports ElsymLogger

''' <summary>
''' Members the other parts of CBridgeTrader call and none of them holds: the logging forms they
''' use (all written to the one logger), the site URL and remoting address from the program's
''' settings, the names the login reply carries.
''' </summary>
Partial Public Class CBridgeTrader

    Private msFullName As String
    Private msUserName As String

    Friend Sub ReportEvent(ByVal message As String, ByVal level As LogLevel, ByVal notify As Boolean)
        WriteLog(message, level, notify)
    End Sub

    Friend Sub LogMessage(ByVal message As String, ByVal level As LogLevel, ByVal notify As Boolean)
        WriteLog(message, level, notify)
    End Sub

    Friend Sub LogMessage(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        Trace(message, ex, level)
    End Sub

    Friend Sub LogException(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        Trace(message, ex, level)
    End Sub

    Friend Sub AddOneError(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        Trace(message, ex, level)
    End Sub

    Friend Sub Trace(ByVal message As String, ByVal level As LogLevel, ByVal notify As Boolean)
        WriteLog(message, level, notify)
    End Sub

    ''' <summary>
    ''' A message the server pushed for the user: it goes to the log as an entry for the user.
    ''' </summary>
    Friend Sub ShowServerMessage(ByVal message As String, ByVal title As String, ByVal url As String, ByVal urlText As String, ByVal extra As String)
        WriteLog("Server message: " & message, LogLevel.VeryImportantForUsers, True)
    End Sub

    Private Shared ReadOnly s_siteURL As String
    Private Shared ReadOnly s_remotingAddress As String

    ''' <summary>
    ''' The program's settings of the server's addresses are read once, before the first trader is
    ''' made: under Mono, System.Web's HttpUtility (which the login uses) takes over the settings of
    ''' any application domain but the first, and they read empty from then on.
    ''' </summary>
    Shared Sub New()
        s_siteURL = ReadAppSetting("BridgeTraderSiteURL")
        s_remotingAddress = "http://" & ReadAppSetting("BTRemotingHost") & ":" & ReadAppSetting("BTRemotingPort") & "/"
    End Sub

    ''' <summary>
    ''' The site to log in to when Init is given none: the program's BridgeTraderSiteURL setting.
    ''' </summary>
    Private Function DefaultSiteURL(ByVal appPrefix As String) As String
        Return s_siteURL
    End Function

    ''' <summary>
    ''' The trading server's remoting address: host and port from the program's settings
    ''' (BTRemotingHost, BTRemotingPort), e.g. "http://127.0.0.1:8081/".
    ''' </summary>
    Private Function BTRemotingAddress() As String
        Return s_remotingAddress
    End Function

    ''' <summary>Decimals of cash amounts: the login reply's cash rounding length.</summary>
    Friend Function GetCurrencyDecimals(ByVal currency As String) As Integer
        Return CashRoundingLength
    End Function

    Private Sub SetFullName(ByVal fullName As String)
        msFullName = fullName
    End Sub

    Private Sub SetUserName(ByVal userName As String)
        msUserName = userName
    End Sub

    ''' <summary>The user's full name and user name as the login reply gives them.</summary>
    Public ReadOnly Property FullName As String
        Get
            Return msFullName
        End Get
    End Property

    Public ReadOnly Property UserName As String
        Get
            Return msUserName
        End Get
    End Property

End Class
