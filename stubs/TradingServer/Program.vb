Imports System.Configuration
Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters
Imports System.Threading

''' <summary>
''' Stand-in for the trading server the client talks to (the product's server can't be had): a
''' console program, run with mono, that listens on 127.0.0.1 on the ports of its settings
''' (TradingServer.exe.config, or Name=value arguments): the trading site over HTTP (HttpPort), the
''' trading link's remoting object (RemotingPort) and the pricing object (PricingPort). It answers
''' from its data file (DataFile) and from what the client sends.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each key As String In ConfigurationManager.AppSettings.AllKeys
            settings(key) = ConfigurationManager.AppSettings(key)
        Next
        For Each arg As String In args
            If arg.Contains("=") Then settings(arg.Substring(0, arg.IndexOf("="c))) = arg.Substring(arg.IndexOf("="c) + 1)
        Next
        Dim trading As New Trading(XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, settings("DataFile"))).Root) With {.PricingPort = CInt(settings("PricingPort"))}
        Listen("trading link", CInt(settings("RemotingPort")))
        Listen("pricing", trading.PricingPort)
        RemotingServices.Marshal(New BTRemotingServer(trading), trading.RemotingUri)
        RemotingServices.Marshal(New PricesServer(trading), Trading.PricesUri)
        Dim site As New Site(trading, CInt(settings("HttpPort")))
        Console.WriteLine("TradingServer: site http://127.0.0.1:" & settings("HttpPort") & "/, trading link tcp://127.0.0.1:" & settings("RemotingPort") & "/" & trading.RemotingUri &
                          ", pricing tcp://127.0.0.1:" & trading.PricingPort & "/" & Trading.PricesUri)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>A TCP channel on 127.0.0.1 that takes the clients' callbacks (full type filter).</summary>
    Private Sub Listen(name As String, port As Integer)
        Dim properties As New Hashtable From {{"name", name}, {"port", port}, {"bindTo", "127.0.0.1"}, {"machineName", "127.0.0.1"}}
        ChannelServices.RegisterChannel(New TcpChannel(properties, New BinaryClientFormatterSinkProvider(), New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full}), False)
    End Sub

End Module
