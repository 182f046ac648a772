Imports System.Threading
Imports BridgeTrader.BridgeTraderLink
Imports BridgeTraderInterfaces

Namespace Base

    ''' <summary>
    ''' Places a ticket's orders on the trading server: builds 002's orders from the ticket's
    ''' inputs and executes them through PTApplication.bridgeTrader. Each placement ends with the
    ''' BTLPlaceOrderStatus event, which carries the executed orders (or why they could not be
    ''' sent), and leaves the server's results in mOrderResults. An asynchronous placement
    ''' returns at once and raises the event on a worker thread; a disposed PTOrder raises none.
    ''' </summary>
    Public Class PTOrder
        Implements IDisposable

        ''' <summary>Where an order was given; sent with it as extra data.</summary>
        Public Enum orderMethods
            unspecified
            single_click
            double_click
            winform_ticket
            openpos_grid
            option_calculator
            margin_calculator
            pricing_model
            risk_manager
            strategy_optimizer
            unspecified_tool
        End Enum

        ''' <summary>
        ''' The server's result codes (IOrderResult.SuccessCode) that the program names. The
        ''' stand-in server answers an order with a value its settings refuse with gkOrderConfigBadValue.
        ''' </summary>
        Public Enum PTActivitySuccessEnum
            gkOrderFailed = 0
            gkOrderConfigBadValue = 3
        End Enum

        ''' <summary>One account's part of a group order.</summary>
        Public Class orderInputs
            Public person_number As Long
            Public cancel_order As Integer
        End Class

        ''' <summary>What a ticket gives for an order.</summary>
        Public Class OrderInputData
            Public BuyOrSell As BridgeTraderBuyIndicator
            Public PersonNumber As Long
            Public Quantity As Integer
            Public GroupNumber As Integer
            Public RequestedPrice As Double
            Public OptionType As BridgeTraderOptionType
            Public Strike As Double
            Public ExpirationDate As Date
            Public ContingentStopTimeInForce As BridgeTraderTimeInForce
            Public ContingentStopRequestedPrice As Double
            Public ContingentLimitTimeInForce As BridgeTraderTimeInForce
            Public ContingentLimitRequestedPrice As Double
            Public OrderInputs As List(Of orderInputs)
            Public ChangePendingOrderInputs As List(Of orderInputs)
        End Class

        ''' <summary>The extra data sent with each order: how it was given.</summary>
        Public Class extraDataParams
            Public Const OrderMethodKey As String = "order_method"
            Public ReadOnly orderMethod As orderMethods

            Public Sub New(ByVal orderMethod As orderMethods)
                Me.orderMethod = orderMethod
            End Sub

            Friend Sub AddTo(ByVal orders As IOrders)
                For Each order As IOrder In orders
                    order.ExtraData(OrderMethodKey) = orderMethod.ToString()
                Next
            End Sub
        End Class

        Public Class BTLPlaceOrderStatusEventArgs
            Inherits EventArgs
            ''' <summary>The orders as the server answered them, each with its ExecutionResult.</summary>
            Public Orders As IOrders
            ''' <summary>Why the orders could not be executed; empty when they were.</summary>
            Public ExceptionMessage As String
        End Class

        Public Event BTLPlaceOrderStatus(ByVal sender As Object, ByVal e As BTLPlaceOrderStatusEventArgs)

        ''' <summary>The results of the last placement (IOrderResult; Nothing where the server gave none).</summary>
        Public mOrderResults As New ArrayList

        Private ReadOnly mApplication As PTApplication
        Private mDisposed As Boolean

        Public Sub New(ByVal application As PTApplication)
            mApplication = application
        End Sub

        ''' <summary>A spot order, or an option order when an option type and a strike are given.</summary>
        Public Sub OpenOrder(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderType As BridgeTraderOrderType, ByVal timeInForce As BridgeTraderTimeInForce,
                             ByVal product As String, ByVal requestedPrice As Double, ByVal quantity As Integer, ByVal personNumber As Long,
                             ByVal strike As Double, ByVal optionType As BridgeTraderOptionType, ByVal expirationDate As Date, ByVal commission As Double,
                             ByVal extraData As extraDataParams, ByVal hedgeType As FxBPricesInterfaces.HedgeType, ByVal asynchronous As Boolean)
            OpenOrder(buyOrSell, orderType, timeInForce, product, requestedPrice, quantity, personNumber, strike, optionType, expirationDate, commission,
                      -1, Nothing, BridgeTraderTimeInForce.None, 0, BridgeTraderTimeInForce.None, 0, extraData, hedgeType, asynchronous)
        End Sub

        ''' <summary>
        ''' An open order of the person's account, or of each account of orderInputs as the group
        ''' groupNumber (a group number above 0); a negative commission leaves the account's own.
        ''' A contingent stop or limit goes with it when its price is above 0.
        ''' </summary>
        Public Sub OpenOrder(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderType As BridgeTraderOrderType, ByVal timeInForce As BridgeTraderTimeInForce,
                             ByVal product As String, ByVal requestedPrice As Double, ByVal quantity As Integer, ByVal personNumber As Long,
                             ByVal strike As Double, ByVal optionType As BridgeTraderOptionType, ByVal expirationDate As Date, ByVal commission As Double,
                             ByVal groupNumber As Integer, ByVal orderInputs As List(Of orderInputs),
                             ByVal contingentStopTimeInForce As BridgeTraderTimeInForce, ByVal contingentStopRequestedPrice As Double,
                             ByVal contingentLimitTimeInForce As BridgeTraderTimeInForce, ByVal contingentLimitRequestedPrice As Double,
                             ByVal extraData As extraDataParams, ByVal hedgeType As FxBPricesInterfaces.HedgeType, ByVal asynchronous As Boolean)
            Dim orders As IOrders
            Dim persons As IEnumerable(Of Long) = {personNumber}
            If groupNumber > 0 Then
                orders = New COrdersGroupOpen
                DirectCast(orders, IOrdersGroupOpen).GroupNumber = CStr(groupNumber)
                If orderInputs IsNot Nothing Then persons = orderInputs.Select(Function(i) i.person_number)
            Else
                orders = New COrders
            End If
            For Each person As Long In persons
                Dim order As IOrderOpen
                If optionType <> BridgeTraderOptionType.NotOption AndAlso strike > 0 Then
                    Dim optionOrder As IOrderOpenOption = New COrderOpenOption
                    optionOrder.OptionType = optionType
                    optionOrder.Strike = strike
                    optionOrder.ExpireDate = expirationDate
                    optionOrder.HedgeType = hedgeType
                    order = optionOrder
                Else
                    order = New COrderOpenSpot
                End If
                order.BuyIndicator = buyOrSell
                order.OrderType = orderType
                order.TimeInForce = TimeInForceOf(orderType, timeInForce)
                order.Symbol = product
                order.RequestedPrice = requestedPrice
                order.Quantity = quantity
                order.PersonNumber = CStr(person)
                If commission >= 0 Then order.CommissionOverride = commission
                If contingentStopRequestedPrice > 0 Then
                    order.ContingentStop.RequestedPrice = contingentStopRequestedPrice
                    order.ContingentStop.TimeInForce = contingentStopTimeInForce
                End If
                If contingentLimitRequestedPrice > 0 Then
                    order.ContingentLimit.RequestedPrice = contingentLimitRequestedPrice
                    order.ContingentLimit.TimeInForce = contingentLimitTimeInForce
                End If
                orders.Add(order)
            Next
            BTLPlaceOrder(orders, extraData, asynchronous)
        End Sub

        ''' <summary>
        ''' Closes the open position of order closeOrderNumber, or quantity of it; as the group
        ''' groupNumber when above 0, each account of orderInputs closing quantity of its part of
        ''' the position's group order (see GroupParts).
        ''' </summary>
        Public Sub CloseOrder(ByVal closeOrderNumber As Long, ByVal product As String, ByVal orderType As BridgeTraderOrderType, ByVal timeInForce As BridgeTraderTimeInForce,
                              ByVal requestedPrice As Double, ByVal quantity As Integer, ByVal commission As Double, ByVal groupNumber As Integer,
                              ByVal orderInputs As List(Of orderInputs), ByVal extraData As extraDataParams, ByVal asynchronous As Boolean)
            Dim orders As IOrdersClose = If(groupNumber > 0, GroupClose(groupNumber), CType(New COrdersClose, IOrdersClose))
            orders.OrderType = orderType
            orders.TimeInForce = TimeInForceOf(orderType, timeInForce)
            If commission >= 0 Then orders.CommissionOverride = commission
            For Each part As Long In GroupParts(closeOrderNumber, groupNumber, orderInputs)
                Dim order As IOrderClose = New COrderClose
                order.OpenTransactionNumber = CStr(part)
                order.OrderType = orderType
                order.TimeInForce = orders.TimeInForce
                order.RequestedPrice = requestedPrice
                order.Quantity = quantity
                If commission >= 0 Then order.CommissionOverride = commission
                orders.Add(order)
            Next
            BTLPlaceOrder(orders, extraData, asynchronous)
        End Sub

        ''' <summary>Cancels the waiting order of the position (of each account's part of it for a group, see GroupParts) and waits for the server's answer.</summary>
        Public Sub CancelOrder(ByVal position As IBTOpenPosition, ByVal groupNumber As Integer, ByVal orderInputs As List(Of orderInputs), ByVal extraData As extraDataParams)
            Dim orders As IOrders = If(groupNumber > 0, GroupClose(groupNumber), CType(New COrders, IOrders))
            For Each part As Long In GroupParts(position.OrderNumber, groupNumber, orderInputs)
                Dim order As IOrderCancel = New COrderCancel
                order.OpenTransactionNumber = CStr(part)
                orders.Add(order)
            Next
            BTLPlaceOrder(orders, extraData, False)
        End Sub

        ''' <summary>
        ''' The order numbers to act on: the order itself; or, for a group (groupNumber above 0)
        ''' order of a group order, each account of orderInputs' part of that group order.
        ''' </summary>
        Private Function GroupParts(ByVal orderNumber As Long, ByVal groupNumber As Integer, ByVal orderInputs As List(Of orderInputs)) As IEnumerable(Of Long)
            Dim position As IBTOpenPosition = If(groupNumber > 0 AndAlso orderInputs IsNot Nothing, CType(mApplication.bridgeTrader.Accounts, CBTAccounts).GetOpenPosition(CStr(orderNumber)), Nothing)
            If position Is Nothing OrElse position.GroupOrderNumber = 0 Then Return {orderNumber}
            Return orderInputs.Select(Function(i) mApplication.bridgeTrader.Accounts.GetAccount(CStr(i.person_number)).OpenPositionByGroupOrderNumber(position.GroupOrderNumber, CStr(i.person_number))).
                Where(Function(p) p IsNot Nothing).Select(Function(p) p.OrderNumber).ToArray()
        End Function

        ''' <summary>The ticket sends its market orders as day orders; 002's orders take a market order without a time in force.</summary>
        Private Shared Function TimeInForceOf(ByVal orderType As BridgeTraderOrderType, ByVal timeInForce As BridgeTraderTimeInForce) As BridgeTraderTimeInForce
            Return If(orderType = BridgeTraderOrderType.MARKET, BridgeTraderTimeInForce.None, timeInForce)
        End Function

        Private Shared Function GroupClose(ByVal groupNumber As Integer) As IOrdersGroupClose
            GroupClose = New COrdersGroupClose
            GroupClose.GroupNumber = CStr(groupNumber)
        End Function

        ''' <summary>
        ''' Executes the orders; asynchronous returns at once and raises BTLPlaceOrderStatus on the
        ''' calling thread's SynchronizationContext (a form's thread), where it has one; else the call
        ''' waits for the server's answer.
        ''' </summary>
        Public Sub BTLPlaceOrder(ByVal orders As IOrders, ByVal extraData As extraDataParams, ByVal asynchronous As Boolean)
            If extraData IsNot Nothing Then extraData.AddTo(orders)
            If asynchronous Then
                Dim context As SynchronizationContext = SynchronizationContext.Current
                ThreadPool.QueueUserWorkItem(Sub() Execute(orders, context))
            Else
                Execute(orders, Nothing)
            End If
        End Sub

        Private Sub Execute(ByVal orders As IOrders, ByVal context As SynchronizationContext)
            Dim e As New BTLPlaceOrderStatusEventArgs With {.Orders = orders}
            Dim results As New ArrayList
            PTInternet.RaiseOnBeforeGetURL()
            Try
                e.Orders = mApplication.bridgeTrader.Execute(orders)
                For Each order As IOrder In e.Orders
                    results.Add(order.ExecutionResult)
                Next
                If e.Orders.UnknownResults IsNot Nothing Then results.AddRange(e.Orders.UnknownResults)
            Catch ex As Exception
                e.ExceptionMessage = ex.Message
            Finally
                PTInternet.RaiseOnAfterGetURL()
            End Try
            mOrderResults = results
            Dim raise As SendOrPostCallback = Sub(state) If Not mDisposed Then RaiseEvent BTLPlaceOrderStatus(Me, e)
            If context Is Nothing Then raise(Nothing) Else context.Post(raise, Nothing)
        End Sub

        ''' <summary>True when the group's orders are all cancels.</summary>
        Public Shared Function IsGroupCancel(ByVal orders As IOrdersGroupClose) As Boolean
            Return orders.Count > 0 AndAlso orders.Cast(Of IOrder)().All(Function(o) TypeOf o Is IOrderCancel)
        End Function

        ''' <summary>The text of a result code; codes the program does not name read as a refused order.</summary>
        Public Shared Function ResultToString(ByVal code As PTActivitySuccessEnum, ByVal strings As Strings.PTStrings) As String
            If Not [Enum].IsDefined(GetType(PTActivitySuccessEnum), code) Then code = PTActivitySuccessEnum.gkOrderFailed
            Return strings.GetValue("order.result." & code.ToString())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mDisposed = True
        End Sub

    End Class

End Namespace
