' Client side of a remoting link to a trading server. It forwards reports, quotes, orders, stats
' and deal-flow subscriptions to the server interface, and it turns data the server pushes back
' into local state and events. Batch updates come in through HandleBatchUpdateEvent and are queued
' per event type under _lockMessageSequence. ProcessEvent drains those queues on the scheduler and
' updates configuration, spreads, account info and liquidity providers, or raises order, quote and
' report notifications. Text commands take a parallel path through HandleServerCommand and
' ProcessServerCommand. RunReport waits on _lockReports until ProcessEvent posts the matching
' result, and _reconnectSettings records what was set up so ConnectedToServer can replay it after
' a reconnect.
Option Explicit On
Option Strict Off

Imports ElsymLogger
Imports System.Xml

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Imports Synchronizer

Namespace BridgeTrader.BridgeTraderLink
''' <summary>
''' Extends the remoting client base class and overrides its attach, connected, batch-update,
''' command and dispose hooks. CoTrader supplies the session ID, report timeout and calendar
''' versions, and receives execution and quote results.
''' </summary>
Public Class BTRemotingClient

    Inherits FxBRemotingClient.FxBRemotingClient

    Implements IBTRemotingClient
    Implements IAccountInfoList

    Private Structure sConfXmlDocAndHash
        Dim XmlDoc As XmlDocument
        Dim NamesHashtable As Hashtable
    End Structure
    ''' <summary>
    ''' Carries only the event type to a scheduled work item. The worker takes the actual message
    ''' from the shared per-type queue, so any work item for a type can process whatever is queued
    ''' for it.
    ''' </summary>
    Private Class sEventWrapper
        Public ReadOnly eventType As FxBPricesInterfaces.fxbEventType
        Public Sub New(fxbEventType As fxbEventType)
            eventType = fxbEventType
        End Sub
    End Class

#Region "Members"

    ''' <summary>
    ''' Strings matched against commands sent by the server in ProcessServerCommand. The
    ''' expired-session text is also searched for in exception messages during reconnection.
    ''' </summary>
    Private Const ccErrExpiredSession As String = "expired_session"
    Private Const ccMarkToMarketDone As String = "mark_to_market_done"
    Private Const ccMarginUpdateComplete As String = "margin_update_complete"
    Private Const ccOpenPositionsUpdated As String = "open_positions_updated"
    Private Const ccSubscription = "subscribed"
    Private Const ccDealFlowSubscription = "subsribed_dealflow"
    Private Const ccSendFullSpreads = "send_full_spreads"
    Private Const ccSendNewConfigurationXML = "send_new_config_xml"
    Private Const ccResendConfiguration = "resend_configuration_config"
    Private Const ccMinimumDateTime = "minimum_datetime"

    Private Const cSerializationLimit As Integer = 300

    Public Event DealCreated As DealCreatedEventHandler Implements IBTNotifications.DealCreated

    Public Event PersonMarginUpdate As PersonMarginUpdateEventHandler Implements IBTNotifications.PersonMarginUpdate
    Public Event OpenPositionsUpdated As OpenPositionsUpdatedEventHandler Implements IBTNotifications.OpenPositionsUpdated

    ''' <summary>
    ''' Work-item scheduler. Batch events and server commands both run on it rather than on the
    ''' thread that delivered them, and Dispose disposes it.
    ''' </summary>
    Private Stats As FxBThreadPoolSchedulerCollection

    ''' <summary>
    ''' Holds the keys replayed after reconnection: ConnectedToPricingServer, SubscribeDealFlow (its
    ''' settings table) and FullSpread. It stays Nothing until the first AttachClientToServer, and
    ''' while it is Nothing every ReconnectSetting write is dropped. Access goes through its
    ''' SyncRoot.
    ''' </summary>
    Private _reconnectSettings As Hashtable

    ''' <summary>
    ''' Server time from the last fetch, paired with the local UTC instant of that fetch;
    ''' SessionTime extrapolates from this pair. Both start at CalendarLoadTimeStamp, which means
    ''' not yet fetched.
    ''' </summary>
    Private _sessionLogTime As DateTime = CalendarLoadTimeStamp
    Private _approximateLogTime As DateTime = CalendarLoadTimeStamp
    Private _lockSessionTime As Object = New Object

    Private CoTrader As CBridgeTrader

    Private _liquidityProviders As CLiquidityProviders = New CLiquidityProviders
    Private Config As CConfiguration
    Private _configurationLoaded As Boolean
    Private AccountInfoList As CAccountInfoList = New CAccountInfoList
    Private Spreads As CSpreads

    ''' <summary>
    ''' UTC instant of the last stats send attempt. The MinValue start makes the first
    ''' ConnectedToServer check see more than one minute elapsed.
    ''' </summary>
    Private _lastClientLoggedTimestamp As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Report results keyed by report ID. ProcessEvent writes them and RunReport removes them.
    ''' _lockReports guards this dictionary and is also the monitor RunReport waits on.
    ''' </summary>
    Private _reportResults As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private _lockReports As Object = New Object

    ''' <summary>
    ''' One FIFO queue per event type, created on first use and guarded by _lockMessageSequence.
    ''' </summary>
    Private _allEvents As Dictionary(Of fxbEventType, Queue(Of fxbServerEventItem)) = New Dictionary(Of fxbEventType, Queue(Of fxbServerEventItem))
    Private _lockMessageSequence As Object = New Object

    ''' <summary>
    ''' Set through SetRemotingServer. While it is Nothing, RemotingServer() falls back to the base
    ''' class proxy.
    ''' </summary>
    Private _remotingServer As IBTRemotingServer = Nothing
#End Region

#Region "Properties"

    Private ReadOnly Property FXBStats() As CFXBStats
        Get
            ' Nothing once Dispose has cleared CoTrader, which makes SendStats and
            ' ConnectedToServer skip their stats work.
            Return If(CoTrader Is Nothing, Nothing, CoTrader.Stats)
        End Get
    End Property

    Private ReadOnly Property IsSessionLoggedIn() As Boolean
        Get

            ' Counts as logged in when CoTrader holds a non-empty session ID. RunReport re-checks
            ' this before and after each wait.
            Return Not String.IsNullOrEmpty(DirectCast(CoTrader, IBridgeTrader).SessionID)

        End Get

    End Property

#End Region

#Region "Methods"

#Region "New"

    ''' <summary>
    ''' Builds the configuration and spreads holders bound to this client and creates the scheduler.
    ''' Account info and liquidity providers are created with their fields. Connecting happens later
    ''' through the base class hooks.
    ''' </summary>
    Public Sub New(ByRef s As CBridgeTrader)

        CoTrader = s

        Config = New CConfiguration(Me, s)

        Spreads = New CSpreads(Me)

        Stats = New FxBThreadPoolSchedulerCollection(New StatFactory)

    End Sub

#End Region

    Private Sub SetRemotingServer(ByRef s As IBTRemotingServer)

        _remotingServer = s

    End Sub

    ''' <summary>
    ''' Prefers an explicitly set server and otherwise casts the base class proxy to
    ''' IBTRemotingServer on every call.
    ''' </summary>
    Private Function RemotingServer() As IBTRemotingServer

        If _remotingServer Is Nothing Then Return CType(fxbRemotingServer(), IBTRemotingServer)

        Return _remotingServer

    End Function


    ''' <summary>
    ''' Returns an estimate of server time. It fetches ServerDateTime at most once every five
    ''' minutes and adds the local time elapsed since that fetch. Example: a fetch returns
    ''' 10:00:00.000; a call 90 s later returns 10:01:30.000 with no network call. After 300 s the
    ''' next call refetches.
    ''' </summary>
    Friend Function SessionTime() As DateTime

        SyncLock _lockSessionTime

            If Subscribed Then

                ' Refetches when nothing has been fetched yet or when the last fetch is at least
                ' 300 s old, and only while subscribed, so no server call is made before
                ' subscription.
                If _sessionLogTime.Equals(CalendarLoadTimeStamp) OrElse
                    DateTime.UtcNow.Subtract(_approximateLogTime).TotalSeconds >= 5 * 60 Then

                    _sessionLogTime = RemotingServer().ServerDateTime()

                    _approximateLogTime = DateTime.UtcNow

                    WriteSessionLog("session time updated -- " & _sessionLogTime.ToString("HH:mm:ss.fff"))

                End If

            End If

            ' Before the first successful fetch, plain local UTC time is returned.
            If _sessionLogTime.Equals(CalendarLoadTimeStamp) Then Return DateTime.UtcNow

            Return _sessionLogTime.AddMilliseconds(DateTime.UtcNow.Subtract(_approximateLogTime).TotalMilliseconds)

        End SyncLock

    End Function

    Public Function GetConfiguration _
       (AccountNumber As Integer,
        Symbol As String,
        Category As String,
        Tag As String) _
        As String Implements IBridgeTraderClient.GetConfiguration

        Return Config.GetConfiguration(AccountNumber,
                           Symbol,
                           Category,
                           Tag)

    End Function

    Public ReadOnly Property AccountInfo() As CAccountInfoList

        Get

            Return AccountInfoList

        End Get

    End Property

    Public Function GetAccounts() As System.Collections.Hashtable Implements IBridgeTraderClient.GetAccounts

        Return AccountInfoList.GetAccounts

    End Function

    ''' <summary>
    ''' Starts the report asynchronously and blocks under _lockReports until ProcessEvent posts a
    ''' result with the same ID, the session ends, or TimeoutReports passes. If the async start
    ''' fails or returns an empty ID while logged in, it falls back to the blocking server call. It
    ''' returns an empty string on timeout, on logout or when the fallback fails.
    ''' </summary>
    Public Function RunReport _
        (reportName As String,
        personNumber As String,
        referenceDate As String,
        dateCoverage As String,
        reportFormat As BridgeTraderReportFormats) _
        As String Implements IBridgeTraderClient.RunReport

        Dim StartTime As DateTime
        Dim s As Boolean = True '    set to false in case of remoting exception // s = successful call

        Dim ID As String = ""
        Dim Result As String = ""

        SyncLock _lockReports

            Try

                ' The returned ID is the key under which the ReportResult branch of ProcessEvent
                ' later stores the result.
                ID = RemotingServer().RunReportAsync(SessionID, reportName, personNumber, referenceDate, dateCoverage, reportFormat)

            Catch ex As Exception

                ' A failure forces the synchronous fallback only while a session exists.
                If IsSessionLoggedIn = True Then s = False

                WriteExceptionEntry("RunReport() [RunReportAsync] error", ex)

            End Try

            If IsSessionLoggedIn Then

                If s And ID.Length > 0 Then

                    StartTime = DateTime.UtcNow

                    ' Monitor.Wait releases _lockReports so ProcessEvent can store the result and
                    ' PulseAll. Pulses for other report IDs just loop again. The elapsed check
                    ' runs after each wake, so the loop ends at the first wake on or after
                    ' TimeoutReports counted from StartTime.
                    Do While _reportResults.ContainsKey(ID) = False

                        If IsSessionLoggedIn() = False Then Exit Do

                        Threading.Monitor.Wait(_lockReports, DirectCast(CoTrader, IBridgeTrader).TimeoutReports)

                        If IsSessionLoggedIn() = False Then Exit Do

                        If DateTime.UtcNow.Subtract(StartTime).TotalMilliseconds >= DirectCast(CoTrader, IBridgeTrader).TimeoutReports Then Exit Do

                    Loop

                    ' On timeout or logout the ID is absent, Result stays empty and s stays True,
                    ' so no synchronous call follows.
                    If _reportResults.ContainsKey(ID) = True Then

                        Result = _reportResults(ID)

                        _reportResults.Remove(ID)

                    End If

                Else

                    s = False

                End If

            End If

        End SyncLock

        ' Synchronous fallback. It runs outside _lockReports, so ProcessEvent can post other
        ' results in the meantime. A RemotingException gets exactly one retry, and any other
        ' exception yields an empty result.
        If s = False Then

            Try

                WriteSessionLog("Call over the network - IsSessionLoggedIn = " & s & ", result equals " & ID)

                Result = RemotingServer().RunReport(SessionID, reportName, personNumber, referenceDate, dateCoverage, reportFormat)

            Catch RemotingEx As System.Runtime.Remoting.RemotingException

                WriteSessionLog("-- Remoting.RemotingException caught --")

                Result = RemotingServer().RunReport(SessionID, reportName, personNumber, referenceDate, dateCoverage, reportFormat)

            Catch ex As Exception

                WriteExceptionEntry("RunReport() error", ex)

                Result = ""

            End Try

        End If

        Return Result

    End Function

    Public Function GetConfigRows _
        (tag As String) _
        As List(Of CConfiguration.CConfigurationRow)

        Return Config.GetConfigRows(tag)

    End Function

    ''' <summary>
    ''' Registers the client callback with the server and sends the session ID, user ID and client
    ''' type. On success it marks the connection for replay by ConnectedToServer.
    ''' </summary>
    Protected Overrides Sub AttachClientToServer()

        Dim ConnectionData As Hashtable
        Dim RemotingSubscription As Exception = Nothing

        ' Created here because the ReconnectSetting setter ignores writes while the table is
        ' Nothing.
        If _reconnectSettings Is Nothing Then
            _reconnectSettings = New Hashtable
        End If

        ConnectionData = New Hashtable

        ConnectionData.Add("SID", Config.SessionId)
        ConnectionData.Add("UserID", Config.UserId)
        ConnectionData.Add("clientType", Config.ClientType)

        Try

            WriteSessionLog("Call remoting interface SubscribeClientCallback()")
            RemotingServer().AttachClient(SessionID, ClientCallbackName, ConnectionData)

        Catch ex As System.Exception

            RemotingSubscription = ex
            WriteExceptionEntry("RemotingSubscription error ", ex)

        End Try

        ' in case of RemotingException try to subscribe once more
        If RemotingSubscription IsNot Nothing Then

            ' Only a RemotingException is retried, and the retry uses the overload without
            ' connection data.
            If TypeOf RemotingSubscription Is System.Runtime.Remoting.RemotingException Then

                Try

                    RemotingSubscription = Nothing

                    WriteSessionLog("Call remoting interface SubscribeClientCallback() 2")

                    RemotingServer().AttachClient(SessionID, ClientCallbackName)

                Catch ex As Exception

                    WriteExceptionEntry("RemotingSubscriptionHost error ", ex)

                    RemotingSubscription = ex

                End Try

            End If

        End If

        If RemotingSubscription Is Nothing Then

            ' Recorded only after a successful attach. ConnectedToServer treats this key as a
            ' reason to replay the stored deal-flow subscription.
            ReconnectSetting("ConnectedToPricingServer") = True

        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless subscribed. The settings are stored for replay and then sent to the
    ''' server. Every error is logged, not thrown, and the elapsed time is always logged.
    ''' </summary>
    Public Sub SubscribeDealFlow _
        (settings As Hashtable) _
        Implements IBridgeTraderClient.SubscribeDealFlow

        Dim StartTime As DateTime = SessionTime()

        If Subscribed() Then

            Try

                ' Stored before the server call, so even a failed subscribe is replayed by
                ' ConnectedToServer after the next reconnect.
                ReconnectSetting("SubscribeDealFlow") = settings

                Try

                    RemotingServer().SubscribeDealFlow(SessionID, settings)

                Catch RemotingEx As System.Runtime.Remoting.RemotingException

                    WriteSessionLog("-- Remoting.RemotingException caught --")

                    ' The retry uses the overload that takes no session ID.
                    RemotingServer().SubscribeDealFlow(settings)

                End Try

            Catch ex As Exception

                WriteExceptionEntry("SubscribeDealFlow() error", ex)

            Finally

                WriteSessionLog("SubscribeDealFlow() > Server: " & SessionID & " > time delay: " & timeDelay(StartTime))

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Removes the stored settings first so a later reconnect no longer resubscribes, then tells
    ''' the server. A RemotingException gets one retry through the overload without a session ID.
    ''' </summary>
    Public Sub UnsubscribeDealFlow() Implements IBridgeTraderClient.UnsubscribeDealFlow

        Dim StartTime As DateTime = SessionTime()

        If Subscribed Then

            Try

                RemoveReconnectSetting("SubscribeDealFlow")

                Try

                    RemotingServer().UnsubscribeDealFlow(SessionID)

                Catch RemotingEx As System.Runtime.Remoting.RemotingException

                    WriteExceptionEntry("-- Remoting.RemotingException caught --", RemotingEx)

                    RemotingServer().UnsubscribeDealFlow()

                End Try

            Catch ex As Exception

                WriteExceptionEntry("UnsubscribeDealFlow() error", ex)

            Finally

                WriteSessionLog("UnsubscribeDealFlow() > Server:  " & SessionID & " > time delay: " & timeDelay(StartTime))

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Asks the server on every read; it returns False without a network call when not subscribed.
    ''' </summary>
    Public ReadOnly Property DealFlowSubscribed _
        As Boolean Implements IBridgeTraderClient.DealFlowSubscribed

        Get
            If Subscribed = False Then Return False
            Return RemotingServer().DealFlowSubscribed(SessionID)

        End Get
    End Property

    ''' <summary>
    ''' Public entry point that passes the item to the same batch handler the base class calls.
    ''' </summary>
    Public Sub fBUE(eventItem As Object)
        HandleBatchUpdateEvent(eventItem)

    End Sub

    ''' <summary>
    ''' Queues a pushed batch under its event type and schedules a work item to process it. The lock
    ''' keeps enqueueing and scheduling ordered with the dequeueing in ProcessEvent.
    ''' </summary>
    Protected Overrides Sub HandleBatchUpdateEvent _
        (eventItem As Object)

        Dim s As fxbServerEventItem = CType(eventItem, fxbServerEventItem)

        Dim msgCount As Integer = 0
        SyncLock _lockMessageSequence

            Dim msgQueue As Queue(Of fxbServerEventItem) = Nothing

            ' A missing or Nothing entry is replaced with a new queue, so the enqueue below always
            ' has a target.
            If Not _allEvents.TryGetValue(s.eventType, msgQueue) OrElse msgQueue Is Nothing Then
                msgQueue = New Queue(Of fxbServerEventItem)()
                _allEvents(s.eventType) = msgQueue
            End If

            ' for these events only the latest message matters
            If s.eventType = fxbEventType.AccountInfo Or
                s.eventType = fxbEventType.SerializedConfiguration Or
                s.eventType = fxbEventType.LPConfiguration Or
                s.eventType = fxbEventType.DealerFlow Then
                ' Clearing drops older snapshots that were not yet processed. A message a worker
                ' has already dequeued is still processed.
                msgQueue.Clear()
            End If

            msgQueue.Enqueue(s)
            msgCount = msgQueue.Count
            ' One work item is scheduled per message, but each item drains the whole queue for its
            ' type, so later items may find the queue empty and return at once.
            Stats.QueueUserWorkItem(
                "processEvent",
                s.eventType.ToString(),
                AddressOf ProcessEvent,
                New sEventWrapper(s.eventType),
                True)

        End SyncLock

        WriteSessionLog(
            "receiving data... event " &
                    s.eventType.ToString.Substring(0, 3) & " [" & msgCount & "]")
    End Sub

    ''' <summary>
    ''' Drains the queue for one event type until it is empty, dequeuing one message at a time under
    ''' _lockMessageSequence and processing it outside the lock. A message can hold several payloads
    ''' joined by cchSignalSplit; each payload is handled by event type in order.
    ''' </summary>
    Private Sub ProcessEvent(s As Object)
        Dim benchmark As Benchmarker
        Dim messageCount As Integer
        Dim Message As fxbServerEventItem
        Dim eventWrapper As sEventWrapper = CType(s, sEventWrapper)
        Dim queue As Queue(Of fxbServerEventItem)

        benchmark = New Benchmarker
        messageCount = 1
        queue = Nothing

        ' messageCount is the queue length before each dequeue, so it never reaches zero here; the
        ' loop ends through the Return statements once the queue is empty.
        Do While messageCount > 0

            Try

                SyncLock _lockMessageSequence
                    If _allEvents.TryGetValue(eventWrapper.eventType, queue) Then
                        If queue.Count = 0 Then Return
                        messageCount = queue.Count
                        Message = queue.Dequeue()
                    Else
                        Return
                    End If
                End SyncLock

                ' Each piece is handled on its own. Example: two payloads joined by the separator
                ' produce two passes through the Select.
                Dim strData() As String = Split(Message.strData, cchSignalSplit)
                Dim i As Integer
                Dim val As String

                For i = 0 To strData.Length - 1

                    val = strData(i)
                    benchmark.Mark(cccLstnSynchronizedProcessing)

                    Select Case Message.eventType

                        Case fxbEventType.FullSpread

                            ' Stamps the current session time into the stored FullSpread settings,
                            ' if any, before loading the new spreads.
                            Dim settings As Hashtable = CType(ReconnectSetting("FullSpread"), Hashtable)

                            If settings IsNot Nothing Then

                                settings("ID") = SessionTime()
                                ReconnectSetting("FullSpread") = settings

                            End If

                            LoadSpreads(val)

                        Case fxbEventType.DealerFlow

                            RaiseEvent DealCreated(val)

                        Case fxbEventType.ServerMessage

                            Try

                                CoTrader.ShowServerMessage(val, "", "", "", "")

                            Catch ex As Exception

                                WriteSessionLog("ShowServerMessage() error")
                                WriteExceptionEntry("ShowServerMessage() err ", ex)

                            End Try

                        Case fxbEventType.SerializedConfiguration

                            ' The result is exposed through ConfigurationLoaded. Pushed
                            ' configuration always has its calendar version checked.
                            _configurationLoaded = LoadConfiguration(val, True)

                        Case fxbEventType.SerializedOrders

                            ' The payload is Base64; its decoded bytes replace the orders table
                            ' file in the application data folder.
                            Dim ordersData() As Byte = Convert.FromBase64String(val)

                            System.IO.File.WriteAllBytes(CoTrader.GetAppDataPath() & cchOrdersTableFile, ordersData)

                        Case fxbEventType.LPConfiguration

                            LoadLiquidityProviders(val)

                        Case fxbEventType.AccountInfo

                            LoadAccountInfo(val)

                        Case fxbEventType.ExecutionStatus

                            ' Raises execution completion even when deserialization fails. In that
                            ' case Orders is Nothing and UnknownResults holds one result carrying
                            ' the exception message.
                            Dim orders As IOrders = New COrders
                            Dim deserializeError As Exception = Nothing

                            Try

                                orders = CType(orders, COrders).Deserialize(val)

                            Catch ex As Exception

                                WriteExceptionEntry("ExecutionStatus deserialization error", ex)
                                deserializeError = ex
                                orders = Nothing

                            End Try

                            Dim ese As New ExecutionStatusEventArgs
                            ese.Orders = orders

                            If orders IsNot Nothing Then
                                ese.UnknownResults = orders.UnknownResults
                            Else

                                Dim res As IOrderResult = New COrderResult
                                CType(res, COrderResult).SetExceptionMessage(deserializeError.Message)

                                Dim unknownResults As New List(Of IOrderResult)
                                unknownResults.Add(res)
                                ese.UnknownResults = unknownResults

                            End If

                            CoTrader.OnExecutionCompleted(ese.Orders, ese.UnknownResults)

                        Case fxbEventType.QuoteResponse

                            Dim quoteOrders As IOrders = New COrders

                            Try

                                quoteOrders = CType(quoteOrders, COrders).Deserialize(val)

                            Catch ex As Exception

                                WriteExceptionEntry("QuoteResponse deserialization error", ex)
                                quoteOrders = Nothing

                            End Try

                            Dim quoteResponse As New QuoteResponseEventArgs

                            ' When deserialization fails, no quote event is raised and only the
                            ' log entry remains.
                            If quoteOrders IsNot Nothing Then

                                quoteResponse.Orders = quoteOrders
                                CoTrader.RaiseQuoteResponse(quoteResponse)

                            End If

                        Case fxbEventType.QuoteRequestStatus

                            ' Empty payloads are ignored. A payload that does not deserialize is
                            ' logged together with its text.
                            If Not String.IsNullOrEmpty(val) Then

                                Try

                                    Dim quoteStatus As QuoteRequestStatusEventArgs =
                                        CType(modBridgeTraderHelper.DeserializeDataContract(val, GetType(QuoteRequestStatusEventArgs)), QuoteRequestStatusEventArgs)

                                    CoTrader.RaiseQuoteRequestStatus(quoteStatus)

                                Catch ex As Exception

                                    WriteExceptionEntry("QuoteRequestStatus deserialization error [" & val & "]", ex)

                                End Try

                            End If

                        Case fxbEventType.ReportResult

                            ' Expects "id;result". Example: "R7;<data>" stores "<data>" under
                            ' "R7". A separator at position 0 (empty ID) or no separator at all is
                            ' rejected.
                            Dim separatorPosition As Integer = val.IndexOf(";")

                            If separatorPosition > 0 Then

                                Dim reportID As String = val.Substring(0, separatorPosition)

                                SyncLock _lockReports

                                    If _reportResults.ContainsKey(reportID) Then

                                        _reportResults.Remove(reportID)

                                    End If

                                    ' A repeated ID replaces the earlier result, and PulseAll
                                    ' wakes every RunReport waiter to check for its own ID.
                                    _reportResults.Add(reportID, val.Substring(separatorPosition + 1))

                                    Threading.Monitor.PulseAll(_lockReports)

                                End SyncLock

                            Else

                                WriteSessionLog("invalid report result received")

                            End If

                    End Select

                    benchmark.Mark(cccLstnSynchronizedProcessing)

                Next

            Catch ex As Exception

                ' Any failure ends this work item. Messages still queued for the type wait for the
                ' next work item scheduled for it.
                Throw New Exception("processEvent() error", ex)

            End Try

            ' -1 in the log marks a message with no data.
            Dim dataLength As Integer = -1

            If Message.strData IsNot Nothing Then dataLength = Message.strData.Length

            WriteSessionLog(
                "processed event " & Message.eventType.ToString.Substring(0, 3) &
                " [" & dataLength.ToString() & "] " & benchmark.AllTagStats())

        Loop

    End Sub


    ''' <summary>
    ''' Imports the spreads XML and raises SpreadsEvent. Exceptions from the import reach the
    ''' caller.
    ''' </summary>
    Public Sub LoadSpreads(SpreadData As String)

        Spreads.ImportSpreadsXML(SpreadData)

        RaiseEvent SpreadsEvent()

    End Sub

    ''' <summary>
    ''' A Nothing string returns False without raising an event; otherwise the string is wrapped in
    ''' an XmlReader for the reader overload.
    ''' </summary>
    Public Function LoadAccountInfo(AccountData As String) As Boolean

        Dim s As Boolean = True

        If AccountData IsNot Nothing Then

            Using st As New System.IO.StringReader(AccountData)

                Using r As System.Xml.XmlReader = XmlReader.Create(st)

                    s = LoadAccountInfo(r)

                End Using

            End Using

        Else

            s = False

        End If

        Return s

    End Function

    ''' <summary>
    ''' Loads account info from XML and raises AccountUpdateEvent whenever loading does not throw,
    ''' whatever LoadFromXml returned. Exceptions are logged and give False.
    ''' </summary>
    Public Function LoadAccountInfo _
        (AccountReader As XmlReader) _
        As Boolean

        Dim loadAccountInfoFromReader As Boolean = False

        Try

            loadAccountInfoFromReader = AccountInfoList.LoadFromXml(AccountReader)

            RaiseEvent AccountUpdateEvent()

        Catch ex As Exception

            WriteSessionLog("LoadSpreadsFromReader() error")
            WriteExceptionEntry("LoadSpreadsFromReader() err ", ex)

        End Try

        Return loadAccountInfoFromReader

    End Function

    ''' <summary>
    ''' Reinitialises the liquidity providers from the payload and raises LPConfigurationEvent
    ''' unless Init throws. Exceptions are logged and give False.
    ''' </summary>
    Public Function LoadLiquidityProviders _
        (LPData As String) _
        As Boolean Implements IBridgeTraderClient.LoadLiquidityProviders

        Dim loadLiquidityProvidersData As Boolean = False

        Try

            loadLiquidityProvidersData = _liquidityProviders.Init(LPData)

            RaiseEvent LPConfigurationEvent()

        Catch ex As Exception

            WriteSessionLog("LoadLiquidityProviders() error")
            WriteExceptionEntry("LoadLiquidityProviders() err ", ex)

        End Try

        Return loadLiquidityProvidersData

    End Function

    ''' <summary>
    ''' A Nothing string gives False; otherwise the string is parsed through the reader overload
    ''' without the export cache.
    ''' </summary>
    Public Function LoadConfiguration(ConfigurationData As String, checkCalendarVersion As Boolean) As Boolean

        If ConfigurationData Is Nothing Then

            LoadConfiguration = False

        Else

            Using st As New System.IO.StringReader(ConfigurationData)

                Using r As XmlReader = XmlReader.Create(st)

                    LoadConfiguration = LoadConfiguration(r, checkCalendarVersion)

                End Using

            End Using

        End If

    End Function

    Public Function LoadConfiguration _
        (ConfigurationReader As XmlReader,
         checkCalendarVersion As Boolean) As Boolean

        Return LoadConfiguration(
          ConfigurationReader,
          checkCalendarVersion,
          createExportXMLCache:=False)

    End Function

    ''' <summary>
    ''' Loads the configuration XML, then optionally reads the calendar version configured for
    ''' CoTrader's user. When that version differs from the last one seen, it is stored and a resend
    ''' may be requested. ConfigurationEvent is raised unless loading itself throws.
    ''' </summary>
    Public Function LoadConfiguration _
        (ConfigurationReader As XmlReader,
        checkCalendarVersion As Boolean,
        createExportXMLCache As Boolean) As Boolean

        Dim serverVersionNumber As Version = Nothing
        Dim loadConfigurationData As Boolean = False

        Try
            loadConfigurationData =
                Config.LoadXml(
                    ConfigurationReader,
                    createExportXMLCache)

            If CoTrader IsNot Nothing Then

                If checkCalendarVersion = True Then

                    Try

                        Dim versionString As String

                        versionString =
                                Config.GetConfigurationString(
                                    CInt(DirectCast(CoTrader, IBridgeTrader).UserID),
                                    Nothing,
                                    cchCalendarVersionCategory,
                                    cchCalendarVersionTag,
                                    "")

                        ' A missing version skips the check. A malformed version string throws
                        ' inside the inner Try and is logged, and ConfigurationEvent still
                        ' follows.
                        If Not String.IsNullOrEmpty(versionString) Then

                            serverVersionNumber = New Version(versionString)  'Server version number

                            ' Acts only when the server version is new or has changed, so repeated
                            ' loads of the same configuration send no further requests.
                            If CoTrader.ServerCalendarVersion Is Nothing OrElse
                                serverVersionNumber <> CoTrader.ServerCalendarVersion Then

                                CoTrader.ServerCalendarVersion = serverVersionNumber

                                RequestNewConfiguration()

                            End If

                        End If

                    Catch ex As Exception

                        WriteExceptionEntry(
                            "CheckCalendarVersion() error", ex)

                    End Try

                End If

            End If

            RaiseEvent ConfigurationEvent()

        Catch ex As Exception

            WriteSessionLog("LoadConfigurationFromReader() error")
            WriteExceptionEntry("LoadConfigurationFromReader() err ", ex)

        End Try

        Return loadConfigurationData

    End Function

    ''' <summary>
    ''' Asks the server to resend configuration only when both calendar versions are known and
    ''' differ, in either direction. Example: local 1.2 and server 1.3 logs "newer" and sends the
    ''' instruction; equal versions send nothing.
    ''' </summary>
    Friend Sub RequestNewConfiguration()

        If CoTrader IsNot Nothing Then

            If CoTrader.CalendarVersion Is Nothing Then Exit Sub

            If CoTrader.ServerCalendarVersion Is Nothing Then Exit Sub

            If CoTrader.ServerCalendarVersion > CoTrader.CalendarVersion Then

                WriteSessionLog("newer calendar version on server: " & CoTrader.ServerCalendarVersion.ToString())

            ElseIf CoTrader.ServerCalendarVersion < CoTrader.CalendarVersion Then

                WriteSessionLog("older calendar version on server: " & CoTrader.ServerCalendarVersion.ToString())

            Else

                Exit Sub

            End If

            Dim Instruction As New Hashtable

            Instruction(ccSendNewConfigurationXML) = ccResendConfiguration

            RemotingServer().SendInstruction(SessionID, Instruction)

        End If

    End Sub

    ''' <summary>
    ''' Hands the command to the scheduler and returns at once, so processing does not run on the
    ''' delivering thread.
    ''' </summary>
    Protected Overrides Sub HandleServerCommand(strCommand As String)

        Stats.QueueUserWorkItem("handleServerCommand",
              "handle server command",
              AddressOf ProcessServerCommand,
              strCommand,
              False)

        WriteSessionLog("handling Server command '" & strCommand & "'")

    End Sub

    ''' <summary>
    ''' Dispatches a server command by exact match (expired session, mark-to-market) or by prefix
    ''' for commands that carry ";"-separated parameters. Unrecognised commands are ignored.
    ''' </summary>
    Private Sub ProcessServerCommand _
        (s As Object)

        Dim command As String = CStr(s)

        If command.Equals(ccErrExpiredSession) Then

            WriteSessionLog("server session expired")

            ' Disconnects and wakes report waiters first, then pauses 500 ms before raising
            ' SessionExpired.
            DisconnectAndReleaseWaiters()

            Threading.Thread.Sleep(500)

            RaiseEvent ServerEvent(BridgeTraderServerEvents.SessionExpired)

        ElseIf command.Equals(ccMarkToMarketDone) Then

            RaiseEvent ServerEvent(BridgeTraderServerEvents.MarkToMarketDone)

        ElseIf command.StartsWith(ccMarginUpdateComplete) Then

            Dim personNumber As Integer = -1
            Dim marginParameters() As String = command.Split(";"c)

            If marginParameters.Length > 1 Then

                ' Example: "margin_update_complete;42" raises PersonMarginUpdate(42). A missing,
                ' non-numeric or non-positive number raises nothing.
                Integer.TryParse(marginParameters(1), personNumber)

            End If

            If personNumber > 0 Then

                RaiseEvent PersonMarginUpdate(personNumber)

            End If

        ElseIf command.StartsWith(ccOpenPositionsUpdated) Then

            Dim Parameters() As String = command.Split(";"c)
            Dim eventTime As String = Nothing
            Dim positions As IEnumerable(Of String)

            If Parameters.Length > 1 Then

                ' Example: "open_positions_updated;12:00;A,B" gives eventTime "12:00" and
                ' positions {A, B}. Without parameters the event still fires, with Nothing and an
                ' empty set.
                If Not String.IsNullOrEmpty(Parameters(1)) Then eventTime = Parameters(1)

            End If

            If Parameters.Length > 2 AndAlso Not String.IsNullOrEmpty(Parameters(2)) Then

                positions = New HashSet(Of String)(Parameters(2).Split(","c))

            Else

                positions = New HashSet(Of String)()

            End If

            Dim strDescr As String = String.Format(
                "[server to client] session {0} has been asking for new margin updates{1}",
                SessionTime(),
                If(Not String.IsNullOrEmpty(eventTime),
                    String.Format("  (timeMargin = {0})", eventTime), ""))

            WriteSessionLog(strDescr)

            RaiseEvent OpenPositionsUpdated(positions, eventTime)

        End If

    End Sub

    ''' <summary>
    ''' Disconnects and then pulses _lockReports, so blocked RunReport calls wake and re-check their
    ''' exit conditions instead of sleeping until the timeout.
    ''' </summary>
    Friend Sub DisconnectAndReleaseWaiters()

        Disconnect()

        SyncLock _lockReports

            WriteSessionLog("-- PULSING ALL THREADS --")

            Threading.Monitor.PulseAll(_lockReports)

        End SyncLock

    End Sub

    ''' <summary>
    ''' The getter returns Nothing for a missing key or a missing table. The setter silently does
    ''' nothing once the table is Nothing, which is the case before the first attach, after Dispose,
    ''' or after an expired session during reconnection.
    ''' </summary>
    Private Property ReconnectSetting(s As String) As Object
        Get

            ReconnectSetting = Nothing

            If _reconnectSettings Is Nothing Then Return Nothing

            SyncLock _reconnectSettings.SyncRoot

                If _reconnectSettings.ContainsKey(s) Then ReconnectSetting = _reconnectSettings(s)

            End SyncLock

        End Get
        Set(value As Object)

            If _reconnectSettings IsNot Nothing Then

                SyncLock _reconnectSettings.SyncRoot

                    _reconnectSettings(s) = value

                End SyncLock

            End If

        End Set
    End Property

    ''' <summary>
    ''' Removal is a no-op when the table is Nothing, and exceptions are swallowed.
    ''' </summary>
    Private Sub RemoveReconnectSetting(s As String)

        If _reconnectSettings IsNot Nothing Then

            SyncLock _reconnectSettings.SyncRoot

                Try

                    _reconnectSettings.Remove(s)

                Catch ex As Exception

                End Try

            End SyncLock

        End If

    End Sub

    ''' <summary>
    ''' Clears the reconnect settings first, so ConnectedToServer finds nothing to replay. It then
    ''' disposes the scheduler, disconnects, and drops the references to configuration, spreads,
    ''' accounts, trader and providers before the base class disposes.
    ''' </summary>
    Public Overrides Sub Dispose(disposing As Boolean)

        If disposing Then

            WriteSessionLog("disposing resouces")

            _reconnectSettings = Nothing

            Try

                ' Disposal errors are ignored so that the disconnect below still runs.
                Stats?.Dispose()

            Catch ex As Exception

            End Try

            Stats = Nothing

            WriteSessionLog("external connection has been disposed")

            Try

                Disconnect()

            Catch ex As Exception

                WriteExceptionEntry("BusinessServices.disconnect() error", ex)

            End Try

            Config = Nothing
            Spreads = Nothing
            AccountInfoList = Nothing
            CoTrader = Nothing

            _liquidityProviders = Nothing

        End If

        MyBase.Dispose(disposing)

    End Sub

    Public ReadOnly Property LPs() As ILiquidityProviders Implements IBridgeTraderClient.LPs
        Get
            Return _liquidityProviders
        End Get
    End Property

    Public Function LiquidityProviders() As Hashtable Implements IBridgeTraderClient.LiquidityProviders

        Return _liquidityProviders.GetLiquidityProviders()

    End Function

    Public Function Configuration() As IConfiguration Implements IBridgeTraderClient.Configuration

        Return Config

    End Function

    ''' <summary>
    ''' Reports False while not subscribed, even when a configuration was loaded earlier.
    ''' </summary>
    Private ReadOnly Property ConfigurationLoaded() As Boolean Implements IBTRemotingClient.ConfigurationLoaded
        Get
            If Not Subscribed Then Return False
            Return _configurationLoaded
        End Get
    End Property

    ''' <summary>
    ''' Sends the orders serialised as text; results return later as ExecutionStatus events.
    ''' </summary>
    Public Sub ExecuteAsync(Orders As IOrders) Implements IBridgeTraderClient.ExecuteAsync

        Dim serializedOrders As String = CType(Orders, COrders).Serialize(True)

        RemotingServer().ExecuteAsync(SessionID, serializedOrders)

    End Sub

    ''' <summary>
    ''' Sets the performance start and label before serialising, then sends the request. Responses
    ''' return later as QuoteResponse and QuoteRequestStatus events.
    ''' </summary>
    Friend Sub QuoteRequest(ByRef orders As IOrders, ByRef settings As Hashtable)

        Dim serializedOrders As String

        CType(orders, COrders).PerformanceStart = DateTime.UtcNow
        CType(orders, COrders).PerformanceLabel = "QuoteRequest"

        serializedOrders = CType(orders, COrders).Serialize(True)

        RemotingServer().QuoteRequest(SessionID, serializedOrders, settings)

    End Sub

    Friend Sub QuoteCancel(quoteId As Guid)

        RemotingServer().QuoteCancel(SessionID, quoteId)

    End Sub

    Private Function GetSpreads() As ISpreads Implements IBTRemotingClient.Spreads

        Return Spreads

    End Function

    ''' <summary>
    ''' Sends collected statistics only when subscribed and the collector is ready, and when there
    ''' are items or force is set. The collector is serialised and cleared in one call. Send errors
    ''' are logged, not thrown.
    ''' </summary>
    Friend Sub SendStats(force As Boolean)

        Dim benchmark As Benchmarker
        Dim statCount As Integer
        Dim serializedStats As String

        If FXBStats IsNot Nothing Then

            If Subscribed AndAlso FXBStats.ReadyToSend AndAlso (FXBStats.StatCount > 0 Or force) Then

                benchmark = New Benchmarker

                ' Updated before the send, so a failed attempt also restarts the one-minute
                ' interval in ConnectedToServer.
                _lastClientLoggedTimestamp = DateTime.UtcNow

                benchmark.Mark("prepare stats")

                statCount = FXBStats.StatCount

                Try

                    serializedStats = FXBStats.SerializeAndClear(force)

                    RemotingServer().ReportStats(SessionID, serializedStats)

                Catch ex As Exception

                    WriteExceptionEntry("SendStats() error", ex)

                End Try

                benchmark.Mark("send stats")

                WriteSessionLog("stats sent: " & statCount & " items " & benchmark.AllTagStats())

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs on each connection. It replays the stored deal-flow subscription when one exists, then
    ''' sends stats if a minute has passed since the last attempt, and a heartbeat if nothing has
    ''' been sent for more than three minutes.
    ''' </summary>
    Protected Overrides Sub ConnectedToServer()

        Dim resubscribe As Boolean
        Dim dealFlowSettings As Hashtable = Nothing
        Dim elapsed As TimeSpan

        If _reconnectSettings IsNot Nothing Then

            resubscribe = False
            dealFlowSettings = Nothing

            SyncLock _reconnectSettings.SyncRoot

                If _reconnectSettings.ContainsKey("ConnectedToPricingServer") Then

                    resubscribe = True

                End If

                If _reconnectSettings.ContainsKey("SubscribeDealFlow") Then

                    resubscribe = True
                    dealFlowSettings = CType(_reconnectSettings("SubscribeDealFlow"), Hashtable)

                End If

            End SyncLock

            ' ConnectedToPricingServer alone sets resubscribe, but only deal flow has anything to
            ' replay.
            If resubscribe Then

                Try

                    If dealFlowSettings IsNot Nothing Then

                        WriteSessionLog("resubscribing deal flow after reconnection")

                        SubscribeDealFlow(dealFlowSettings)

                    End If

                Catch ex As Exception

                    WriteExceptionEntry("ConnectedToServer() error", ex)

                    ' An expired session drops every stored setting, which stops replays and makes
                    ' later ReconnectSetting writes no-ops until AttachClientToServer creates a
                    ' new table.
                    If ex.Message.IndexOf(ccErrExpiredSession) >= 0 Then

                        _reconnectSettings = Nothing

                    End If

                End Try

            End If

        End If

        elapsed = DateTime.UtcNow.Subtract(_lastClientLoggedTimestamp)

        If elapsed.TotalMinutes >= 1 Then

            If FXBStats IsNot Nothing Then

                SendStats(False)

                elapsed = DateTime.UtcNow.Subtract(_lastClientLoggedTimestamp)

                ' Re-measured after SendStats. Example: the last send was 4 minutes ago and no
                ' stats are pending, so SendStats sends nothing, 240 s exceeds 180 s, and a
                ' heartbeat goes out.
                If elapsed.TotalSeconds > 180 And FXBStats.StatCount = 0 Then

                    FXBStats.SendHeartbeat()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Tells the base class which interface the server proxy has to implement.
    ''' </summary>
    Protected Overrides Function ServerInterfaceType() As Type

        Return GetType(IBTRemotingServer)

    End Function

#End Region

#Region "Events"

    Public Event ServerEvent As ServerEventHandler Implements IBTNotifications.ServerEvent

#Region "LP Config Changed"

    ''' <summary>
    ''' Shadows hides any same-named base member. RaiseEvent in this class fires these events, so
    ''' handlers must attach through this class or IBTNotifications.
    ''' </summary>
    Public Shadows Event LPConfigurationEvent _
       As LPConfigurationEventHandler Implements IBTNotifications.LPConfigurationEvent

    Public Shadows Event AccountUpdateEvent _
        As AccountUpdateEventHandler Implements IBTNotifications.AccountUpdateEvent

    Public Shadows Event ConfigurationEvent _
        As ConfigurationEventHandler Implements IBTNotifications.ConfigurationEvent
    Public Shadows Event SpreadsEvent As SpreadsEventHandler Implements IBTNotifications.SpreadsEvent

#End Region

#End Region

#Region "Shared"

    ''' <summary>
    ''' Sentinel for server time not yet fetched; it is the start value of both session time fields.
    ''' </summary>
    Private Const CalendarLoadTimeStamp As Date = #1/1/2000#

#End Region

End Class
End Namespace
