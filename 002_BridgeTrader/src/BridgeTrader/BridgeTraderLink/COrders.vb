' Holds a batch of orders that is serialized to a server, and later matches the server's XML
' results back onto those orders. Orders are added through the IOrders members. Serialize clears
' each order's parameters and serializes the whole batch with the helper's known order types.
' DeserializeResults parses each orderresult node through ReadResult and hands the result to the
' first order that the active matching rule accepts; results that no order accepts collect in the
' unknown-results list. The client orders GUID and the quote attributes are reset by Initializer
' on construction and again before deserialization.
Imports System.Runtime.Serialization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Newtonsoft.Json

Namespace BridgeTrader.BridgeTraderLink
    ''' <summary>
    ''' Because of the opt-in setting, only the DataMember-marked fields below are written, both by
    ''' the data contract serializer and by Json.NET.
    ''' </summary>
    <DataContract>
    <JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
    Public Class COrders
        Implements IOrders
        ''' <summary>
        ''' Elements are declared as IOrder, so serializing them depends on the concrete order types
        ''' supplied by GetOrderKnownTypes.
        ''' </summary>
        <DataMember(Name:="orders")>
        Private Orders As List(Of IOrder)
        ''' <summary>
        ''' Stays Nothing until the first unmatched result arrives, so with EmitDefaultValue False
        ''' it is left out of the payload in that case.
        ''' </summary>
        <DataMember(Name:="unknown_exceptions", EmitDefaultValue:=False)>
        Private orderUnknownResults As List(Of IOrderResult)
        <DataMember(Name:="clientordersid", EmitDefaultValue:=False)> _
        Private clientOrdersID As Guid
        <DataMember(Name:="quoteattributes", EmitDefaultValue:=False)>
        Private quoteAttr As quoteAttributes
        ''' <summary>
        ''' Both performance fields are public and are omitted from the payload while they hold
        ''' their default values.
        ''' </summary>
        <DataMember(Name:="perfstart", EmitDefaultValue:=False)> Public PerformanceStart As Date
        <DataMember(Name:="perflabel", EmitDefaultValue:=False)> Public PerformanceLabel As String

        ''' <summary>
        ''' ReadResult compares exception messages against this exact text to force success to
        ''' False, so the wording must stay identical in both places.
        ''' </summary>
        Private ReadOnly errorMessage As String = "Failure while deserializing results on server"
        ''' <summary>
        ''' Builds a label from the order count and the concrete type of the first order only. For
        ''' example, three cancel orders give "CANCEL-3", and two spot orders give
        ''' "CALL-MULTILEG-2". An empty list, a single cancel order, or several orders that start
        ''' with an open option all give "".
        ''' </summary>
        Public ReadOnly Property PerformanceVariable() As String
            Get
                Dim result As String = ""
                If Orders.Count = 0 Then
                Else
                    If Orders.Count = 1 Then
                        If TypeOf Orders(0) Is COrderOpenSpot Then
                            Dim i As IOrderOpenSpot = CType(Orders(0), IOrderOpenSpot)
                            ' Unlike the option label, no hyphen separates the prefix from the
                            ' order type.
                            result = "SPOT" & i.OrderType.ToString
                        ElseIf TypeOf Orders(0) Is COrderOpenOption Then
                            Dim i As IOrderOpenOption = CType(Orders(0), IOrderOpenOption)
                            result = "OPEN-OPTION-" & i.OrderType.ToString
                        ElseIf TypeOf Orders(0) Is COrderClose Then
                            Dim i As IOrderClose = CType(Orders(0), IOrderClose)
                            result = "CLOSE" & i.OrderType.ToString
                        ElseIf Not TypeOf Orders(0) Is COrderCancel Then
                        End If
                    Else
                        If TypeOf Orders(0) Is COrderCancel Then
                            result = "CANCEL" & "-" & Orders.Count
                        ElseIf TypeOf Orders(0) Is COrderOpenOption Then
                        ElseIf TypeOf Orders(0) Is COrderOpenSpot Then
                            result = "CALL-MULTILEG" & "-" & Orders.Count
                        Else
                        End If
                    End If
                End If
                Return result

            End Get
        End Property

        Public Sub New()
            Initializer()
        End Sub

        ''' <summary>
        ''' Shared by the constructor and OnDeserializing, because the data contract serializer does
        ''' not run constructors. Fields that are absent from a payload therefore keep these
        ''' defaults instead of being left unset.
        ''' </summary>
        Private Sub Initializer()
            orderUnknownResults = Nothing
            Orders = New List(Of IOrder)
            clientOrdersID = Guid.NewGuid()
            quoteAttr = New quoteAttributes
            ' Sets the quote fields to neutral values: zero IDs, empty names, an empty GUID, a
            ' 1900 expiry and not tradeable.
            SetQuoteAttributes(0, "", 0, "", Guid.Empty, Nothing, #1/1/1900#, False, "", Nothing)
        End Sub
        <OnDeserializing> _
        Private Sub OnDeserializingMethod(ByVal s As StreamingContext)
            Initializer()
        End Sub

        Private Sub IOrders_Add(ByVal Order As IOrder) Implements IOrders.Add
            Orders.Add(Order)
        End Sub

        Private ReadOnly Property IOrders_Count() As Integer Implements IOrders.Count
            Get
                Return Orders.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As IOrder Implements IOrders.Item
            Get
                Return Orders(Index)
            End Get
        End Property

        ''' <summary>
        ''' Every element is cast to COrder, so an IOrder implementation that is not a COrder makes
        ''' serialization throw.
        ''' </summary>
        Public Function Serialize(ByVal useXML As Boolean) As String
            Dim c As IOrder
            For Each c In Orders
                CType(c, COrder).ClearParams()
            Next
            Return modBridgeTraderHelper.SerializeDataContract(Me, GetType(COrders), modBridgeTraderHelper.GetOrderKnownTypes(), useXML)
        End Function

        ''' <summary>
        ''' Returns a new instance built from the string; the current object is left unchanged.
        ''' </summary>
        Public Function Deserialize(ByVal str As String) As Object
            Return CType(modBridgeTraderHelper.DeserializeDataContract(str, GetType(COrders), modBridgeTraderHelper.GetOrderKnownTypes()), IOrders)
        End Function

        Public Sub AddToUnknownResults(ByRef orderResult As IOrderResult) Implements IOrders.AddToUnknownResults
            ' Creates the list lazily, which keeps UnknownResults at Nothing until something is
            ' recorded.
            If orderUnknownResults Is Nothing Then orderUnknownResults = New List(Of IOrderResult)
            orderUnknownResults.Add(orderResult)
        End Sub

        ''' <summary>
        ''' Works in two phases. It first loads the XML and folds any problem into orderException,
        ''' then it turns each result node into an IOrderResult and assigns it to an order. forHedge
        ''' sends results into hedge results instead of execution results.
        ''' </summary>
        Public Sub DeserializeResults(ByVal strResultXML As String, ByVal orderException As Exception, ByVal forHedge As Boolean) _
            Implements IOrders.DeserializeResults
            Dim d As New System.Xml.XmlDocument
            Dim nodes As System.Xml.XmlNodeList = Nothing
            ' Disables resolution of external resources while the server XML is loaded.
            d.XmlResolver = Nothing
            Try
                If Not String.IsNullOrEmpty(strResultXML) Then
                    d.LoadXml(strResultXML)
                    nodes = d.SelectNodes("root/orderresult")
                    If nodes Is Nothing OrElse nodes.Count = 0 Then
                        ' A well-formed document with no orderresult nodes is treated as a
                        ' failure, and the caller's exception is kept as the inner exception.
                        orderException = New Exception("No order results received from server", orderException)
                    End If
                ElseIf orderException Is Nothing Then
                    ' An empty response without a caller exception gets the server-failure
                    ' message, which ReadResult later turns into success False.
                    orderException = New Exception(errorMessage)
                End If
            Catch ex As Exception
                Dim innerException As Exception = ex
                If orderException IsNot Nothing Then
                    innerException = orderException
                End If
                orderException = New Exception("Failure while deserializing results on client", innerException)
            End Try
            ' Defaults to one pass so that, even with no nodes, one result carrying the exception
            ' message is still produced and assigned. For example, empty XML gives i = 1 and Node
            ' = Nothing.
            Dim i As Integer = 1
            Dim Node As System.Xml.XmlNode
            Dim orderResultReadedFromServer As IOrderResult
            Dim match As Boolean = False
            If nodes IsNot Nothing AndAlso nodes.Count > 0 Then
                i = nodes.Count
            End If
            For index As Integer = 0 To i - 1
                Node = Nothing
                If nodes IsNot Nothing AndAlso index < nodes.Count Then
                    Node = nodes(index)
                End If
                orderResultReadedFromServer = ReadResult(Node, orderException)
                match = False
                ' The rules are checked in priority order: hedge mode, then a close collection,
                ' then a group open, then a matching client order ID. Without an ID, the result
                ' goes to the first order that has no result, or to a multileg order with unknown
                ' results. The first order that matches takes the result.
                For Each order As IOrder In Orders
                    If forHedge Then
                        If TypeOf order Is IOrderOpenOption AndAlso CType(order, IOrderOpenOption).HedgeType <> HedgeType.None Then
                            If CType(order, IOrderOpenOption).HedgeResult Is Nothing Then
                                match = True
                            End If
                        ElseIf TypeOf order Is IOrderOpenOptionMultileg Then
                            If CType(order, IOrderOpenOptionMultileg).HedgeType <> HedgeType.None Then
                                If CType(order, IOrderOpenOptionMultileg).HedgeResult Is Nothing Then
                                    match = True
                                End If
                            End If
                        End If
                    ElseIf TypeOf Me Is IOrdersClose Then
                        If TypeOf order Is IOrderClose Then
                            If CType(order, IOrderClose).OpenTransactionNumber = orderResultReadedFromServer.OpenOrderNumber Then
                                match = True
                            End If
                        ElseIf TypeOf order Is IOrderCancel Then
                            If CType(order, IOrderCancel).OpenTransactionNumber = orderResultReadedFromServer.TransactionNumber Then
                                match = True
                            End If
                        End If
                    ElseIf TypeOf Me Is IOrdersGroupOpen Then
                        ' Every order in a group-open collection is cast to IOrderOpen and matched
                        ' by person number.
                        If CType(order, IOrderOpen).PersonNumber = orderResultReadedFromServer.PersonNumber Then
                            match = True
                        End If
                    ElseIf Not String.IsNullOrEmpty(orderResultReadedFromServer.ClientOrderID) Then
                        If order.ClientOrderID = orderResultReadedFromServer.ClientOrderID Then
                            match = True
                        End If
                    ElseIf order.ExecutionResult Is Nothing Then
                        match = True
                    ElseIf TypeOf order Is IOrderOpenOptionMultileg Then
                        If CType(order, COrderOpenOptionMultileg).HasUnknownResults() Then
                            match = True
                        End If
                    End If
                    If match Then
                        If forHedge Then
                            If TypeOf order Is IOrderOpenOption Then
                                CType(order, COrderOpenOption).set_HedgeResult(orderResultReadedFromServer)
                            ElseIf TypeOf order Is IOrderOpenOptionMultileg Then
                                CType(order, COrderOpenOptionMultileg).SetHedgeResult(orderResultReadedFromServer)
                            End If
                        Else
                            CType(order, COrder).SetExecutionResult(orderResultReadedFromServer)
                            If TypeOf order Is IOrderOpenOptionMultileg Then
                                ' ReadResult is called again on the same node, so the legs get a
                                ' separate result object. The order-level result is then reset to
                                ' not executed, with no exception and success cleared.
                                Dim legResult As IOrderResult = ReadResult(Node, orderException)
                                CType(order.ExecutionResult, COrderResult).PopulateProperty("success", Nothing)
                                CType(order.ExecutionResult, COrderResult).PopulateProperty("hasexception", "False")
                                CType(order.ExecutionResult, COrderResult).PopulateProperty("executed", "False")
                                For legIndex As Integer = 0 To CType(order, IOrderOpenOptionMultileg).Count - 1
                                    Dim orderLeg As IOrderOptionLeg = CType(order, IOrderOpenOptionMultileg)(legIndex)
                                    ' Legs that already have a result keep it.
                                    If orderLeg.ExecutionResult Is Nothing Then
                                        CType(orderLeg, COrderOptionLeg).SetExecutionResult(legResult)
                                    End If
                                Next
                            End If
                        End If
                        Exit For
                    End If
                Next
                ' A result that no order accepts is kept in the unknown-results list instead of
                ' being dropped.
                If Not match Then
                    AddToUnknownResults(orderResultReadedFromServer)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Always returns a new COrderResult. orderException is passed ByRef: when Node is Nothing
        ''' and no exception exists yet, the "Server empty result" exception created here is passed
        ''' back to the caller. Later iterations and the leg ReadResult call then see it.
        ''' </summary>
        Private Function ReadResult(ByRef Node As System.Xml.XmlNode, ByRef orderException As Exception) _
            As IOrderResult
            Dim exc As Exception = Nothing
            Dim result As IOrderResult = New COrderResult()
            If Node IsNot Nothing Then
                Try
                    CType(result, COrderResult).LoadItems(Node)
                Catch ex As Exception
                    exc = ex
                End Try
            ElseIf orderException Is Nothing Then
                orderException = New Exception("Server empty result")
            End If
            ' The batch-level exception message takes precedence over a node-level load error.
            If exc IsNot Nothing Or orderException IsNot Nothing Then
                If orderException IsNot Nothing Then
                    CType(result, COrderResult).SetExceptionMessage(orderException.Message)
                ElseIf exc IsNot Nothing Then
                    ' The prefix is joined directly to the error message, with no separator.
                    CType(result, COrderResult).SetExceptionMessage("Serveres exeption" & exc.Message)
                End If
            End If
            If orderException IsNot Nothing Then
                ' Detected by message text, so only the server-failure message defined in
                ' errorMessage forces success to False.
                If orderException.Message = errorMessage Then
                    CType(result, COrderResult).PopulateProperty("success", "False")
                End If
            End If
            ' Any result whose open order number equals its transaction number is flagged as
            ' having an exception.
            If result.OpenOrderNumber = result.TransactionNumber Then
                CType(result, COrderResult).PopulateProperty("hasexception", "True")
            End If
            Return result
        End Function

        ''' <summary>
        ''' Enumerates the underlying list directly, so adding or removing orders during a For Each
        ''' makes the enumeration throw.
        ''' </summary>
        Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Orders.GetEnumerator
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty list, when no unknown results have been recorded.
        ''' </summary>
        Private ReadOnly Property IOrders_UnknownResults() As List(Of IOrderResult) Implements IOrders.UnknownResults
            Get
                Return orderUnknownResults
            End Get
        End Property

        Private ReadOnly Property IOrders_ClientOrdersID() As Guid Implements IOrders.ClientOrdersID
            Get
                Return clientOrdersID
            End Get
        End Property

        Private ReadOnly Property IOrders_QuoteAttributes() As quoteAttributes Implements IOrders.QuoteAttributes
            Get
                Return quoteAttr
            End Get
        End Property
        ''' <summary>
        ''' Overwrites every field of the current quote attributes in one call; Initializer uses it
        ''' to set the defaults.
        ''' </summary>
        Public Sub SetQuoteAttributes(ByVal feedID As Integer, ByVal feedName As String, ByVal lpID As Integer, ByVal lpName As String, ByVal QuoteIdentifier As Guid, ByVal Status As QuoteStatus, ByVal validUntil As Date, ByVal tradeable As Boolean, ByVal StatusText As String, ByRef Hedge As ILPHedgeQuote)
            quoteAttr.feedID = feedID
            quoteAttr.feedName = feedName
            quoteAttr.lpID = lpID
            quoteAttr.lpName = lpName
            quoteAttr.StatusText = StatusText
            quoteAttr.Hedge = Hedge
            quoteAttr.QuoteIdentifier = QuoteIdentifier
            quoteAttr.Status = Status
            quoteAttr.validUntil = validUntil
            quoteAttr.Tradeable = tradeable
        End Sub
        Private Sub IOrders_RemoveAt(index As Integer) Implements IOrders.RemoveAt
            Orders.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Clears the unknown results and each order's execution result. Each order is cast to
        ''' COrder, and hedge results are not touched here.
        ''' </summary>
        Private Sub IOrders_ResetResults() Implements IOrders.ResetResults
            Dim c As IOrder
            orderUnknownResults = Nothing
            For Each c In Orders
                CType(c, COrder).RemoveExecutionResult()
            Next
        End Sub

        ''' <summary>
        ''' Gives the batch a fresh identity, for example before it is submitted again.
        ''' </summary>
        Public Sub ResetClientOrdersId()
            clientOrdersID = Guid.NewGuid()
        End Sub

    End Class
End Namespace
