' Declares the event and helper types that the CBridgeTrader partial class relies on.
' CQuoteRequest keeps together the state of one HTTP quote request: the request, its response
' stream, a read buffer, a decoder and the accumulated text, plus completion, error and status
' fields. SExchangeRateCache records one exchange rate with its symbol, base currency, request
' time and a validity flag.
Imports BridgeTraderInterfaces
Imports Synchronizer
Imports System.Web
Imports ElsymLogger
Imports Newtonsoft.Json
Imports FxBPricesInterfaces
Imports FxBPrices.FxBPricesRemote
Imports System.Text
Imports System.Net
Imports System.IO


Partial Public Class CBridgeTrader
    Implements IBridgeTrader, IDisposable, IBTConnector

#Region "Events"

    Private Event QuoteRequestStatus As QuoteRequestStatusEventHandler Implements IBridgeTrader.QuoteRequestStatus

#End Region

    Private Class CQuoteRequest
        Public RequestData As New StringBuilder("")
        ''' <summary>
        ''' A VB array bound is the upper index, so this buffer holds 1025 bytes.
        ''' </summary>
        Public BufferRead(1024) As Byte
        Public Request As Net.HttpWebRequest
        Public ResponseStream As Stream
        Public Completed As Boolean = False
        Public RequestError As Exception = Nothing
        ''' <summary>
        ''' A Decoder keeps state between calls, so a UTF-8 character split across two buffer reads
        ''' still decodes correctly.
        ''' </summary>
        Public StreamDecode As Decoder = System.Text.Encoding.UTF8.GetDecoder()
        Public StatusCode As HttpStatusCode
    End Class
    Private Structure SExchangeRateCache
        Dim Symbol As String
        Dim BaseCurrency As String
        Dim DateRequest As DateTime
        Dim Valid As Boolean
        Dim Rate As Double
    End Structure

    Private Delegate Sub ExecuteOrdersDelegate(ByVal Orders As IOrders)

End Class
