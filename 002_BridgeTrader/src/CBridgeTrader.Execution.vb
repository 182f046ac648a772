' Executes trade order batches for the bridge trader and reads quote responses over HTTP
' asynchronously. Orders go through ExecuteOrdersInternal, which either hands them to
' RemotingClient or calls the connector's ExecuteOrders directly or through a delegate's
' BeginInvoke. Completions are delivered to OnExecutionCompleted, which raises ExecutionStatus.
' Blocking remoting calls meet their completions through two dictionaries keyed by ClientOrdersID:
' mOrderEvents holds the wait handle and mPendingOrders holds the returned orders, both guarded by
' locking mOrderEvents. HTTP quote requests run as a chain of callbacks, GetResponseCallback then
' repeated ReadCallback, that fill a CQuoteRequest and mark it Completed.
Imports System.Web
Imports BridgeTraderInterfaces
Imports BridgeTraderInterfaces.BTGlobals
Imports FxBPricesInterfaces
Imports System.Xml
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports System.Threading

Partial Public Class CBridgeTrader
    Implements IBridgeTrader
    Implements IDisposable
    Implements IBTConnector

    ''' <summary>
    ''' Chunk size in bytes for each BeginRead on a quote response stream.
    ''' </summary>
    Private Const BufferSize = 1024

    ''' <summary>
    ''' Completion of the HTTP request for the CQuoteRequest carried in AsyncState. On success it
    ''' starts the read chain; on failure it records the error and marks the request done, so a
    ''' failed request never leaves Completed unset.
    ''' </summary>
    Private Sub GetResponseCallback(ByVal s As System.IAsyncResult)
        Dim so = CType(s.AsyncState, CQuoteRequest)
        Try
            ' it is, so capture the response itself
            Dim response As HttpWebResponse = so.Request.EndGetResponse(s)

            ' capture the response status within the state holder
            so.StatusCode = response.StatusCode

            ' fetch a response stream from the response and begin reading it
            Dim stream As Stream = response.GetResponseStream
            so.ResponseStream = stream
            stream.BeginRead(so.BufferRead, 0, BufferSize, AddressOf ReadCallback, so)
        Catch ex As Exception

            so.RequestError = ex
            If TypeOf ex Is System.Net.WebException Then
                Try
                    ' A WebException for an HTTP error status still carries the server response.
                    ' When it has none, the access fails and the empty Catch leaves StatusCode as
                    ' it was.
                    Dim webResponse As HttpWebResponse = CType(CType(ex, System.Net.WebException).Response, HttpWebResponse)
                    so.StatusCode = webResponse.StatusCode
                Catch
                End Try
            End If

            ' Completed is set last, after the exception and status, so anything polling it sees
            ' them filled in.
            so.Completed = True
        End Try
    End Sub

    ''' <summary>
    ''' Reads one chunk per call and issues BeginRead again with the same state until EndRead
    ''' returns 0, which marks the end of the stream. Any exception ends the chain with RequestError
    ''' set and Completed true.
    ''' </summary>
    Private Sub ReadCallback(ByVal s As System.IAsyncResult)
        Dim state = CType(s.AsyncState, CQuoteRequest)
        Try
            Dim stream As Stream = state.ResponseStream
            Dim read As Integer = stream.EndRead(s)
            If read > 0 Then
                Dim chars(BufferSize) As Char
                Dim len As System.Int32 = state.StreamDecode.GetChars(state.BufferRead, 0, read, chars, 0)
                Dim result As System.String = New System.String(chars, 0, len)
                result = Encoding.UTF8.GetString(state.BufferRead, 0, read)
                ' Chunks accumulate in RequestData in arrival order. Only one read is outstanding
                ' at a time, because the next BeginRead is issued only after the append.
                state.RequestData.Append(result)
                stream.BeginRead(state.BufferRead, 0, BufferSize, AddressOf ReadCallback, state)
            Else
                state.Completed = True
                stream.Close()
            End If
        Catch ex As Exception
            state.RequestError = ex
            state.Completed = True
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the tab privileges document. Len returns 0 for both Nothing and an empty string, so
    ''' either falls back to the connector's TabPrivs. LoadXml throws on malformed XML, leaving
    ''' m_tabXMLDoc as a new empty document.
    ''' </summary>
    Private Sub LoadTabPrivs(ByVal s As String)
        m_tabXMLDoc = New XmlDocument
        If Len(s) = 0 Then s = m_btConnector.TabPrivs

        m_tabXMLDoc.LoadXml(s)

    End Sub

    ''' <summary>
    ''' Runs a single order synchronously by wrapping it in a one-item COrders. A connector error
    ''' message becomes an exception; otherwise the result is copied back onto the caller's order,
    ''' which must be a COrder for the cast to succeed. With no ExecutionResult the order is left
    ''' unchanged.
    ''' </summary>
    Private Sub PlaceOrder(ByVal Order As BridgeTraderInterfaces.IOrder) Implements BridgeTraderInterfaces.IBridgeTrader.PlaceOrder
        Dim orders As BridgeTraderInterfaces.IOrders = New COrders
        orders.Add(Order)
        ' Execute may return a different collection instance than the one passed in, because the
        ' blocking remoting path swaps in the orders delivered by the completion. For that reason
        ' the result is read from the returned collection.
        orders = Execute(orders)
        If Not orders(0).ExecutionResult Is Nothing Then
            If Not (String.IsNullOrEmpty(orders(0).ExecutionResult.ExceptionMessage)) Then
                Throw New Exception("Connector error: " & orders(0).ExecutionResult.ExceptionMessage)
            End If

            CType(Order, COrder).SetExecutionResult(orders(0).ExecutionResult)
        End If
    End Sub

    Private Function Execute(ByVal orders As BridgeTraderInterfaces.IOrders) As BridgeTraderInterfaces.IOrders Implements BridgeTraderInterfaces.IBridgeTrader.Execute
        ExecuteOrdersInternal(orders, False)
        Return orders
    End Function

    ''' <summary>
    ''' Returns at once; results arrive later through the ExecutionStatus event.
    ''' </summary>
    Private Sub ExecuteAsync(ByVal orders As BridgeTraderInterfaces.IOrders) Implements BridgeTraderInterfaces.IBridgeTrader.ExecuteAsync
        ExecuteOrdersInternal(orders, True)
    End Sub

    'This is a callback method - called when the async task is finished...
    'AsyncResult is actually a reference to the Invoke request
    Private Sub ExecuteCallback(ByVal s As System.IAsyncResult)
        ' UnknownResults is read from the state before EndInvoke. EndInvoke rethrows any exception
        ' raised by ExecuteOrders on the worker thread, and in that case OnExecutionCompleted is
        ' not reached.
        Dim m As Runtime.Remoting.Messaging.AsyncResult
        m = CType(s, Runtime.Remoting.Messaging.AsyncResult)

        Dim ee As System.Collections.Generic.List(Of BridgeTraderInterfaces.IOrderResult)
        ee = Nothing

        If Not (s.AsyncState Is Nothing) Then
            ee = CType(s.AsyncState, BridgeTraderInterfaces.IOrders).UnknownResults
        End If
        CType(m.AsyncDelegate, CBridgeTrader.ExecuteOrdersDelegate).EndInvoke(s)
        Dim de As BridgeTraderInterfaces.IOrders
        de = CType(m.AsyncState, BridgeTraderInterfaces.IOrders)
        OnExecutionCompleted(de, ee)
    End Sub

    ''' <summary>
    ''' Single completion point for executions. It hands the result to a thread blocked in
    ''' ExecuteOrdersInternal if one registered this ClientOrdersID, and it always raises
    ''' ExecutionStatus from the Finally block, even when signaling or timing fails.
    ''' </summary>
    Friend Sub OnExecutionCompleted(ByRef s As IOrders, ByRef UnknownResults As List(Of IOrderResult))
        Dim dDone As Guid
        Dim eventArgs As ExecutionStatusEventArgs = New ExecutionStatusEventArgs
        eventArgs.Orders = s
        eventArgs.UnknownResults = UnknownResults

        Try
            If s IsNot Nothing Then
                dDone = s.ClientOrdersID
            End If
            ' If s is Nothing, dDone stays Guid.Empty. Only orders registered by a blocking call
            ' are signaled, so fire-and-forget completions skip this block. Both maps are used
            ' under the lock of mOrderEvents, as completions come on other threads.
            SyncLock mOrderEvents
                If mOrderEvents.ContainsKey(dDone) Then
                    Dim ev As Threading.AutoResetEvent
                    ev = mOrderEvents.Item(dDone)
                    ' The result is stored before the handle is removed and signaled, so the waiting
                    ' thread finds it in mPendingOrders as soon as WaitOne returns.
                    mPendingOrders.Item(dDone) = s
                    mOrderEvents.Remove(s.ClientOrdersID)
                    ev.Set()
                End If
            End SyncLock
            RecordTiming("", "BridgeTraderLink.Execute.UnblockingError", CType(s, COrders).PerformanceVariable, CType(s, COrders).PerformanceLabel, CType(s, COrders).PerformanceStart, Date.UtcNow)
        Catch ex As Exception
            LogException("Exception when sending orders result: ", ex, MidebexLogger.LogLevel.ERR)
        Finally
            modBridgeTraderHelper.ProcessDelegate(ExecutionStatusEvent, New Object() {Me, eventArgs})
        End Try
    End Sub

    Public Event ExecutionStatus As BridgeTraderInterfaces.ExecutionStatusEventHandler Implements BridgeTraderInterfaces.IBridgeTrader.ExecutionStatus

    ''' <summary>
    ''' s is ByRef because the blocking remoting path replaces it with the orders object stored by
    ''' OnExecutionCompleted, and the caller then sees that object.
    ''' </summary>
    Private Sub ExecuteOrdersInternal(ByRef s As BridgeTraderInterfaces.IOrders, ByVal UseAsync As Boolean)

        Dim arv As System.Threading.AutoResetEvent = Nothing
        Dim UseRemoting As System.Boolean

        CType(s, COrders).PerformanceStart = Date.UtcNow
        s.ResetResults()

        UseRemoting = False
        ' Remoting is chosen when the quote carries a positive lpID and a non-empty
        ' QuoteIdentifier, or otherwise when the BLOCKEXECUTION setting, which defaults to 1,
        ' equals 1. For example, lpID 0 with the setting at 0 goes straight to the connector.
        If s.QuoteAttributes.lpID > 0 AndAlso s.QuoteAttributes.QuoteIdentifier <> Guid.Empty Then
            UseRemoting = True
        ElseIf m_btRemote.Configuration().GetConfigurationInt(Me.UserID, Nothing, "BLOCKEXECUTION", "BridgeTraderLink.QueryData.Block", 1) = 1 Then
            UseRemoting = True
        End If

        If UseRemoting Then
            CType(s, COrders).PerformanceLabel = "QuoteIdentifier"
            arv = Nothing
            If UseAsync Then
                'fire and forget the request
                CType(s, COrders).PerformanceLabel &= "ExecuteAsync"
            Else
                ' The handle is registered before the request is sent, so a completion that
                ' arrives quickly still finds it in mOrderEvents. Registering after the send could
                ' miss the signal and end in a timeout.
                arv = New System.Threading.AutoResetEvent(False)
                SyncLock mOrderEvents
                    mOrderEvents.Item(s.ClientOrdersID) = arv
                End SyncLock
            End If
            RemotingClient.ExecuteAsync(s)
            If Not UseAsync Then
                ' The call blocks for up to Timeout. On timeout the handle stays in
                ' mOrderEvents and an exception is thrown.
                If arv.WaitOne(Timeout, False) Then
                    SyncLock mOrderEvents
                        ' TryGetValue writes the completed orders into s, replacing the caller's
                        ' collection.
                        If mPendingOrders.TryGetValue(s.ClientOrdersID, s) Then
                            mPendingOrders.Remove(s.ClientOrdersID)
                        Else
                            LogMessage("Request has been signaled as done, but no response has been logged", MidebexLogger.LogLevel.ERR, False)
                            Throw New Exception("Request has been signaled as done, but no response has been logged")
                        End If
                    End SyncLock
                Else
                    LogMessage("Timeout waiting for trading platform window", MidebexLogger.LogLevel.ERR, False)
                    Throw New System.Exception("Timeout waiting for response from trading platform window")
                End If
            End If
        Else
            CType(s, COrders).PerformanceLabel = "Execute"
            If UseAsync Then
                CType(s, COrders).PerformanceLabel &= "BeginInvoke"
                ' s is passed as the delegate's state so that ExecuteCallback can recover the
                ' orders and their UnknownResults.
                Call New CBridgeTrader.ExecuteOrdersDelegate(AddressOf m_btConnector.ExecuteOrders).BeginInvoke(s, New System.AsyncCallback(AddressOf ExecuteCallback), s)
            Else
                ' Runs on the caller's thread and returns only after the connector finishes.
                m_btConnector.ExecuteOrders(s)
            End If
        End If

        Try
            ' Timing is recorded only when nothing above threw, so timeouts and missing responses
            ' skip it. A failure while recording is logged and swallowed.
            RecordTiming("", "BridgeTraderLink.Execute.UnblockingError", CType(s, COrders).PerformanceVariable, CType(s, COrders).PerformanceLabel, CType(s, COrders).PerformanceStart, Date.UtcNow)
        Catch ex As Exception
            LogException("BlockExecution exception: " & UseRemoting, ex, MidebexLogger.LogLevel.ERR)
        End Try
    End Sub

End Class
