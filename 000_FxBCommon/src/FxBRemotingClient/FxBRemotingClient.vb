Imports System.Net
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters
Imports System.Threading
Imports ElsymLogger
Imports Synchronizer

Namespace FxBRemotingClient

    ''' <summary>
    ''' The client side of a .NET Remoting link to a server (trading or pricing) over TCP.
    ''' Connect finds the first url that answers, publishes a callback object on this process's
    ''' own channel, lets the subclass attach it to the server (AttachClientToServer, which hands
    ''' over ClientCallbackName) and calls ConnectedToServer. The server then pushes data through
    ''' the callback, which reaches HandleBatchUpdateEvent and HandleServerCommand. While
    ''' subscribed, the server's clock is read every KeepAliveInterval; when that fails the link is
    ''' connected again the same way, ConnectedToServer included.
    ''' </summary>
    Public MustInherit Class FxBRemotingClient
        Implements IRemotingClient

        ''' <summary>Joins several values in one pushed message (fxbServerEventItem.strData).</summary>
        Public Const cchSignalSplit As String = ChrW(30)
        ''' <summary>Benchmark tag of the processing of pushed messages.</summary>
        Public Const cccLstnSynchronizedProcessing As String = "synchronized processing"
        ''' <summary>Configuration category and tag under which the server names its calendar version.</summary>
        Public Const cchCalendarVersionCategory As String = "Calendar"
        Public Const cchCalendarVersionTag As String = "CalendarVersion"
        ''' <summary>File name, in the program's data folder, of the orders table the server sends.</summary>
        Public Const cchOrdersTableFile As String = "OrdersTable.dat"

        Private Const KeepAliveInterval As Integer = 60000
        Private Const ChannelName As String = "FxBRemotingClient"

        Private Shared _channel As TcpChannel
        Private Shared ReadOnly _channelLock As New Object

        Private ReadOnly _lock As New Object
        Private _urls As List(Of Uri)
        Private _server As Object
        Private _callback As ClientCallback
        Private _callbackName As String
        Private _subscribed As Boolean
        Private _sessionID As String
        Private _computeStat As Boolean = True
        Private _keepAlive As Timer
        ''' <summary>The server's clock less this machine's, as last read.</summary>
        Private _clockOffset As TimeSpan

        ''' <summary>When set, the session log and exceptions are written to it.</summary>
        Public Property ExternalLogger As ThreadLogger

        ''' <summary>The server's interface; Connect asks the server object for this type.</summary>
        Protected MustOverride Function ServerInterfaceType() As Type

        ''' <summary>Registers ClientCallbackName with the server.</summary>
        Protected MustOverride Sub AttachClientToServer()

        ''' <summary>A message the server pushed.</summary>
        Protected MustOverride Sub HandleBatchUpdateEvent(eventItem As Object)

        ''' <summary>A command the server sent.</summary>
        Protected Overridable Sub HandleServerCommand(command As String)
        End Sub

        ''' <summary>Called after each (re)connection, once the client is attached.</summary>
        Protected Overridable Sub ConnectedToServer()
        End Sub

        Public ReadOnly Property SessionID As String
            Get
                Return _sessionID
            End Get
        End Property

        ''' <summary>True from a successful Connect until Unsubscribe, Logout or Disconnect.</summary>
        Public ReadOnly Property Subscribed As Boolean
            Get
                Return _subscribed
            End Get
        End Property

        ''' <summary>The url of this client's callback object, which the server calls back.</summary>
        Protected ReadOnly Property ClientCallbackName As String
            Get
                Return _callbackName
            End Get
        End Property

        ''' <summary>The proxy of the server object, of ServerInterfaceType; Nothing when not connected.</summary>
        Protected Function fxbRemotingServer() As Object
            Return _server
        End Function

        Public Sub Connect(urls As List(Of Uri), timeoutMilliseconds As Integer, security As SecurityOptions, compression As CompressionOptions, sessionId As String) Implements IRemotingClient.Connect
            SyncLock _lock
                _urls = New List(Of Uri)(urls)
                _sessionID = sessionId
                RegisterChannel(timeoutMilliseconds, urls.All(Function(u) u.IsLoopback))
                ConnectToServer()
                If _keepAlive Is Nothing Then _keepAlive = New Timer(AddressOf KeepAlive, Nothing, KeepAliveInterval, KeepAliveInterval)
            End SyncLock
        End Sub

        ''' <summary>
        ''' One TCP channel per process serves every client: it carries the calls to the servers and
        ''' listens (on a free port, on loopback when every server is local) for their callbacks.
        ''' </summary>
        Private Shared Sub RegisterChannel(timeoutMilliseconds As Integer, loopback As Boolean)
            SyncLock _channelLock
                If _channel IsNot Nothing Then Return
                Dim properties As New Hashtable From {{"name", ChannelName}, {"port", 0}, {"timeout", timeoutMilliseconds}}
                If loopback Then
                    properties("bindTo") = IPAddress.Loopback.ToString()
                    properties("machineName") = IPAddress.Loopback.ToString()
                End If
                Dim serverSinks As New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full}
                _channel = New TcpChannel(properties, New BinaryClientFormatterSinkProvider(), serverSinks)
                ChannelServices.RegisterChannel(_channel, False)
            End SyncLock
        End Sub

        Private Sub ConnectToServer()
            Dim lastError As Exception = Nothing
            _server = Nothing
            For Each url As Uri In _urls
                Try
                    Dim server As Object = Activator.GetObject(ServerInterfaceType(), "tcp://" & url.Host & ":" & url.Port & url.AbsolutePath)
                    _clockOffset = DirectCast(server, IFxBRemotingServer).ServerDateTime() - Date.UtcNow
                    _server = server
                    WriteSessionLog("connected to " & url.ToString())
                    Exit For
                Catch ex As Exception
                    lastError = ex
                    WriteExceptionEntry("connecting to " & url.ToString() & " failed", ex)
                End Try
            Next
            If _server Is Nothing Then
                _subscribed = False
                Throw New RemotingException("No server answered at " & String.Join(", ", _urls), lastError)
            End If
            If _callback Is Nothing Then
                _callback = New ClientCallback(Me)
                Dim objectUri As String = Guid.NewGuid().ToString("N")
                RemotingServices.Marshal(_callback, objectUri)
                _callbackName = _channel.GetUrlsForUri(objectUri)(0)
            End If
            AttachClientToServer()
            _subscribed = True
            ConnectedToServer()
        End Sub

        ''' <summary>
        ''' Reads the server's clock; if that fails, connects again. Errors are logged.
        ''' </summary>
        Private Sub KeepAlive(state As Object)
            If Not Monitor.TryEnter(_lock) Then Return
            Try
                If Not _subscribed Then Return
                Try
                    _clockOffset = DirectCast(_server, IFxBRemotingServer).ServerDateTime() - Date.UtcNow
                Catch ex As Exception
                    WriteExceptionEntry("server link lost, connecting again", ex)
                    ConnectToServer()
                End Try
            Catch ex As Exception
                WriteExceptionEntry("reconnect failed", ex)
            Finally
                Monitor.Exit(_lock)
            End Try
        End Sub

        ''' <summary>
        ''' The server's clock, as read when the link was made or last kept alive, moved on by this
        ''' machine's clock since: prices and quotes ask for it many times a second, which would
        ''' otherwise each be a call to the server.
        ''' </summary>
        Public Function DateTime() As Date
            Return Date.UtcNow + _clockOffset
        End Function

        ''' <summary>
        ''' Attaches the client again, so that the server pushes its current data anew.
        ''' </summary>
        Public Sub GetPrices()
            SyncLock _lock
                If _subscribed Then AttachClientToServer()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Withdraws the callback object, so the server's pushes no longer arrive; the link to the
        ''' server stays (DateTime still answers).
        ''' </summary>
        Public Sub Unsubscribe()
            SyncLock _lock
                _subscribed = False
                If _callback IsNot Nothing Then RemotingServices.Disconnect(_callback)
                _callback = Nothing
                _callbackName = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Ends the session: unsubscribes and forgets the session id; with disconnect, the link to
        ''' the server is dropped too.
        ''' </summary>
        Public Sub Logout(disconnect As Boolean)
            Unsubscribe()
            _sessionID = Nothing
            If disconnect Then Me.Disconnect()
        End Sub

        ''' <summary>Unsubscribes, stops the keep-alive and drops the link to the server.</summary>
        Public Sub Disconnect()
            Unsubscribe()
            SyncLock _lock
                If _keepAlive IsNot Nothing Then _keepAlive.Dispose()
                _keepAlive = Nothing
                _server = Nothing
            End SyncLock
        End Sub

        ''' <summary>With False, timeDelay no longer measures.</summary>
        Public Sub SetComputeStat(compute As Boolean)
            _computeStat = compute
        End Sub

        ''' <summary>The milliseconds since startTime (UTC), e.g. "12 ms"; empty when not measuring.</summary>
        Protected Function timeDelay(startTime As Date) As String
            If Not _computeStat Then Return ""
            Return CLng(Date.UtcNow.Subtract(startTime).TotalMilliseconds).ToString() & " ms"
        End Function

        Protected Sub WriteSessionLog(message As String)
            Dim logger As ThreadLogger = ExternalLogger
            If logger IsNot Nothing Then logger.SetState(message, LogLevel.Normal, False)
        End Sub

        Protected Sub WriteExceptionEntry(message As String, ex As Exception)
            Dim logger As ThreadLogger = ExternalLogger
            If logger IsNot Nothing Then logger.WriteExceptionEntry(message, ex, LogLevel.ERR)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Overridable Sub Dispose(disposing As Boolean)
            If disposing Then Disconnect()
        End Sub

        ''' <summary>
        ''' The object the server calls back; it hands each call to its client.
        ''' </summary>
        Public Class ClientCallback
            Inherits MarshalByRefObject

            Private ReadOnly _client As FxBRemotingClient

            Friend Sub New(client As FxBRemotingClient)
                _client = client
            End Sub

            Public Sub BatchUpdateEvent(eventItem As Object)
                _client.HandleBatchUpdateEvent(eventItem)
            End Sub

            Public Sub ServerCommand(command As String)
                _client.HandleServerCommand(command)
            End Sub

            ''' <summary>Lives until its client withdraws it.</summary>
            Public Overrides Function InitializeLifetimeService() As Object
                Return Nothing
            End Function
        End Class

    End Class

End Namespace
