Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters
Imports System.Threading
Imports FxBPricesInterfaces
Imports Synchronizer
Imports Xunit

''' <summary>
''' The remoting transport on 127.0.0.1: a server object in a second application domain, reached
''' over TCP, calls the client back.
''' </summary>
Public Class FxBRemotingClientTests

    Public Interface ITestServer
        Inherits FxBRemotingClient.IFxBRemotingServer
        Sub AttachClient(sessionId As String, callbackName As String)
    End Interface

    ''' <summary>
    ''' On attach it pushes one message and one command back through the client's callback.
    ''' </summary>
    Public Class TestServer
        Inherits MarshalByRefObject
        Implements ITestServer

        Public Shared ReadOnly Clock As New Date(2024, 1, 2, 3, 4, 5, DateTimeKind.Utc)
        Public AttachedSession As String

        Public Function ServerDateTime() As Date Implements FxBRemotingClient.IFxBRemotingServer.ServerDateTime
            Return Clock
        End Function

        Public Sub AttachClient(sessionId As String, callbackName As String) Implements ITestServer.AttachClient
            AttachedSession = sessionId
            ThreadPool.QueueUserWorkItem(
                Sub()
                    Dim callback = DirectCast(Activator.GetObject(GetType(FxBRemotingClient.FxBRemotingClient.ClientCallback), callbackName), FxBRemotingClient.FxBRemotingClient.ClientCallback)
                    callback.BatchUpdateEvent(New fxbServerEventItem With {.eventType = fxbEventType.ServerMessage, .strData = "hello"})
                    callback.ServerCommand("mark_to_market_done")
                End Sub)
        End Sub

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Runs in the server's domain: listens on 127.0.0.1 and publishes a TestServer.
    ''' </summary>
    Public Class ServerHost
        Inherits MarshalByRefObject

        Private _server As TestServer

        Public Function Start() As String
            Dim properties As New Hashtable From {{"name", "test server"}, {"port", 0}, {"bindTo", "127.0.0.1"}, {"machineName", "127.0.0.1"}}
            Dim channel As New TcpChannel(properties, New BinaryClientFormatterSinkProvider(), New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full})
            ChannelServices.RegisterChannel(channel, False)
            _server = New TestServer
            RemotingServices.Marshal(_server, "TestServer")
            Return channel.GetUrlsForUri("TestServer")(0)
        End Function

        Public Function AttachedSession() As String
            Return _server.AttachedSession
        End Function
    End Class

    Private Class TestClient
        Inherits FxBRemotingClient.FxBRemotingClient

        Public ReadOnly Received As New CountdownEvent(2)
        Public EventItem As fxbServerEventItem
        Public Command As String

        Protected Overrides Function ServerInterfaceType() As Type
            Return GetType(ITestServer)
        End Function

        Protected Overrides Sub AttachClientToServer()
            DirectCast(fxbRemotingServer(), ITestServer).AttachClient(SessionID, ClientCallbackName)
        End Sub

        Protected Overrides Sub HandleBatchUpdateEvent(eventItem As Object)
            Me.EventItem = DirectCast(eventItem, fxbServerEventItem)
            Received.Signal()
        End Sub

        Protected Overrides Sub HandleServerCommand(command As String)
            Me.Command = command
            Received.Signal()
        End Sub
    End Class

    Private Shared Function UnusedPortUrl() As Uri
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return New Uri("tcp://127.0.0.1:" & port & "/TestServer")
    End Function

    <Fact>
    Public Sub Connect_skips_a_dead_url_attaches_and_receives_the_servers_pushes()
        Dim domain As AppDomain = AppDomain.CreateDomain("test server", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim host = DirectCast(domain.CreateInstanceAndUnwrap(GetType(ServerHost).Assembly.FullName, GetType(ServerHost).FullName), ServerHost)
            Dim serverUrl As New Uri(host.Start())

            Using client As New TestClient
                client.Connect(New List(Of Uri) From {UnusedPortUrl(), serverUrl}, 5000, SecurityOptions.None, CompressionOptions.None, "session-1")

                Assert.True(client.Subscribed)
                Assert.InRange(client.DateTime(), TestServer.Clock, TestServer.Clock.AddMinutes(1))
                Assert.True(client.Received.Wait(TimeSpan.FromSeconds(20)))
                Assert.Equal(fxbEventType.ServerMessage, client.EventItem.eventType)
                Assert.Equal("hello", client.EventItem.strData)
                Assert.Equal("mark_to_market_done", client.Command)
                Assert.Equal("session-1", host.AttachedSession())
            End Using
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    <Fact>
    Public Sub Connect_throws_and_stays_unsubscribed_when_no_server_answers()
        Using client As New TestClient
            Assert.Throws(Of RemotingException)(Sub() client.Connect(New List(Of Uri) From {UnusedPortUrl()}, 5000, SecurityOptions.None, CompressionOptions.None, "session-1"))
            Assert.False(client.Subscribed)
        End Using
    End Sub

End Class
