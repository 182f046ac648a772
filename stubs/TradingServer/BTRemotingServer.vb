Imports System.Threading
Imports BridgeTrader.BridgeTraderLink
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

''' <summary>
''' Stand-in trading server (stubs/TradingServer), not the product's server: the remoting object
''' of the trading link (IBTRemotingServer) that 002's BTRemotingClient calls. A client attached
''' with a live session gets the account list, the configuration, the liquidity providers and the
''' spreads; orders it sends (COrders as DataContract XML) are carried out and come back with their
''' results in an ExecutionStatus, followed by the open_positions_updated and
''' margin_update_complete commands; reports run on the accounts' orders and the symbols. Requests for quote
''' are not served.
''' </summary>
Public Class BTRemotingServer
    Inherits MarshalByRefObject
    Implements IBTRemotingServer

    Private ReadOnly _trading As Trading
    Private ReadOnly _clients As New Dictionary(Of String, FxBRemotingClient.FxBRemotingClient.ClientCallback)
    Private ReadOnly _dealFlow As New HashSet(Of String)

    Public Sub New(trading As Trading)
        _trading = trading
        AddHandler trading.OrdersFilled,
            Sub(changed)
                Dim sessions As String()
                SyncLock _clients
                    sessions = _clients.Keys.ToArray()
                End SyncLock
                Announce(sessions, changed)
            End Sub
    End Sub

    Public Function ServerDateTime() As Date Implements FxBRemotingClient.IFxBRemotingServer.ServerDateTime
        Return Date.UtcNow
    End Function

    Private Sub CheckSession(sessionId As String)
        If Not _trading.IsSession(sessionId) Then Throw New InvalidOperationException("expired_session")
    End Sub

    Public Sub AttachClient(SessionID As String, ClientCallbackName As String) Implements IBTRemotingServer.AttachClient
        AttachClient(SessionID, ClientCallbackName, Nothing)
    End Sub

    Public Sub AttachClient(SessionID As String, ClientCallbackName As String, ConnectionData As Hashtable) Implements IBTRemotingServer.AttachClient
        CheckSession(SessionID)
        SyncLock _clients
            _clients(SessionID) = DirectCast(Activator.GetObject(GetType(FxBRemotingClient.FxBRemotingClient.ClientCallback), ClientCallbackName), FxBRemotingClient.FxBRemotingClient.ClientCallback)
        End SyncLock
        ThreadPool.QueueUserWorkItem(
            Sub()
                Push(SessionID, fxbEventType.AccountInfo, _trading.AccountInfoXml())
                Push(SessionID, fxbEventType.SerializedConfiguration, _trading.ConfigurationXml())
                Push(SessionID, fxbEventType.LPConfiguration, _trading.LiquidityProvidersXml())
                Push(SessionID, fxbEventType.FullSpread, _trading.SpreadsXml())
            End Sub)
    End Sub

    ''' <summary>Sends a message to a session's client; a client that no longer answers is dropped.</summary>
    Private Sub Push(sessionId As String, eventType As fxbEventType, data As String)
        Send(sessionId, Sub(c) c.BatchUpdateEvent(New fxbServerEventItem With {.eventType = eventType, .strData = data}))
    End Sub

    Private Sub Command(sessionId As String, text As String)
        Send(sessionId, Sub(c) c.ServerCommand(text))
    End Sub

    Private Sub Send(sessionId As String, action As Action(Of FxBRemotingClient.FxBRemotingClient.ClientCallback))
        Dim client As FxBRemotingClient.FxBRemotingClient.ClientCallback = Nothing
        SyncLock _clients
            If Not _clients.TryGetValue(sessionId, client) Then Return
        End SyncLock
        Try
            action(client)
        Catch ex As Exception
            Console.WriteLine("client of session " & sessionId & " dropped: " & ex.Message)
            SyncLock _clients
                _clients.Remove(sessionId)
            End SyncLock
        End Try
    End Sub

    Public Function RunReport(SessionID As String, reportName As String, personNumber As String, referenceDate As String, dateCoverage As String, reportFormat As BridgeTraderReportFormats) As String Implements IBTRemotingServer.RunReport
        CheckSession(SessionID)
        Return _trading.ReportHtml(reportName, personNumber, ReportDay(referenceDate), If(dateCoverage, ""))
    End Function

    ''' <summary>The report's day, as the client writes it (yyyyMMdd); today when it names none.</summary>
    Private Shared Function ReportDay(referenceDate As String) As Date
        Dim day As Date
        Return If(Date.TryParseExact(referenceDate, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, day), day, Date.UtcNow.Date)
    End Function

    ''' <summary>Returns the report's id at once; the report follows as ReportResult "id;html".</summary>
    Public Function RunReportAsync(SessionID As String, reportName As String, personNumber As String, referenceDate As String, dateCoverage As String, reportFormat As BridgeTraderReportFormats) As String Implements IBTRemotingServer.RunReportAsync
        CheckSession(SessionID)
        Dim id As String = Guid.NewGuid().ToString("N")
        ThreadPool.QueueUserWorkItem(Sub() Push(SessionID, fxbEventType.ReportResult, id & ";" & _trading.ReportHtml(reportName, personNumber, ReportDay(referenceDate), If(dateCoverage, ""))))
        Return id
    End Function

    Public Sub SubscribeDealFlow(SessionID As String, settings As Hashtable) Implements IBTRemotingServer.SubscribeDealFlow
        CheckSession(SessionID)
        SyncLock _dealFlow
            _dealFlow.Add(SessionID)
        End SyncLock
    End Sub

    Public Sub UnsubscribeDealFlow(SessionID As String) Implements IBTRemotingServer.UnsubscribeDealFlow
        SyncLock _dealFlow
            _dealFlow.Remove(SessionID)
        End SyncLock
    End Sub

    Public Function DealFlowSubscribed(SessionID As String) As Boolean Implements IBTRemotingServer.DealFlowSubscribed
        SyncLock _dealFlow
            Return _dealFlow.Contains(SessionID)
        End SyncLock
    End Function

    ''' <summary>Without a session the server cannot tell whose deal flow it is.</summary>
    Public Sub SubscribeDealFlow(settings As Hashtable) Implements IBTRemotingServer.SubscribeDealFlow
        Throw New NotSupportedException("Deal flow is subscribed per session")
    End Sub

    Public Sub UnsubscribeDealFlow() Implements IBTRemotingServer.UnsubscribeDealFlow
        Throw New NotSupportedException("Deal flow is subscribed per session")
    End Sub

    ''' <summary>The client asks for the configuration again when its calendar differs from the server's.</summary>
    Public Sub SendInstruction(SessionID As String, Instruction As Hashtable) Implements IBTRemotingServer.SendInstruction
        CheckSession(SessionID)
        If CStr(Instruction("send_new_config_xml")) = "resend_configuration_config" Then
            ThreadPool.QueueUserWorkItem(Sub() Push(SessionID, fxbEventType.SerializedConfiguration, _trading.ConfigurationXml()))
        End If
    End Sub

    Public Sub ExecuteAsync(SessionID As String, serializedOrders As String) Implements IBTRemotingServer.ExecuteAsync
        CheckSession(SessionID)
        Dim orders As IOrders = DirectCast(New COrders().Deserialize(serializedOrders), IOrders)
        ThreadPool.QueueUserWorkItem(Sub() Execute(SessionID, orders))
    End Sub

    ''' <summary>
    ''' The orders go back with their results; the deal flow's subscribers get the results too.
    ''' </summary>
    Private Sub Execute(sessionId As String, orders As IOrders)
        Dim changed As New Dictionary(Of Integer, List(Of Long))
        Dim reply As String = _trading.Execute(orders, changed).ToString()
        orders.DeserializeResults(reply, Nothing, False)
        Push(sessionId, fxbEventType.ExecutionStatus, DirectCast(orders, COrders).Serialize(True))
        Dim subscribers As String()
        SyncLock _dealFlow
            subscribers = _dealFlow.ToArray()
        End SyncLock
        For Each subscriber As String In subscribers
            Push(subscriber, fxbEventType.DealerFlow, reply)
        Next
        Announce({sessionId}, changed)
    End Sub

    ''' <summary>Tells the sessions which positions of which accounts changed.</summary>
    Private Sub Announce(sessions As IEnumerable(Of String), changed As Dictionary(Of Integer, List(Of Long)))
        Dim time As String = Date.UtcNow.ToString("s")
        For Each sessionId As String In sessions
            For Each account In changed
                Command(sessionId, "open_positions_updated;" & time & ";" & String.Join(",", account.Value))
                Command(sessionId, "margin_update_complete;" & account.Key)
            Next
        Next
    End Sub

    Public Sub QuoteRequest(SessionID As String, serializedOrders As String, settings As Hashtable) Implements IBTRemotingServer.QuoteRequest
        Throw New NotSupportedException("The stand-in server quotes no requests for quote")
    End Sub

    Public Sub QuoteCancel(SessionID As String, quoteId As Guid) Implements IBTRemotingServer.QuoteCancel
        Throw New NotSupportedException("The stand-in server quotes no requests for quote")
    End Sub

    ''' <summary>The client's usage statistics: taken and not kept.</summary>
    Public Sub ReportStats(SessionID As String, serializedStats As String) Implements IBTRemotingServer.ReportStats
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class
