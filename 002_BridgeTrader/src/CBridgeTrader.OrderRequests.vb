' Sends order requests to a remote bridge service and logs them. For each request it builds a
' plain-text payload of "Key --> value" lines describing an open, close or cancel order, logs it,
' posts it through GetWebPage, and passes the reply or any caught exception to the collection's
' DeserializeResults. Independent collections yield one request per order. Single orders, group
' collections and close collections yield one request that covers the whole collection. All
' logging goes through the optional ThreadLogger in m_Logger, and WriteLog does nothing until the
' Logger property is assigned.
#Region " Imports "

Imports System.Math

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ElsymLogger

#End Region

Partial Public Class CBridgeTrader

    ''' <summary>
    ''' Backing field for the Logger property; it can be Nothing, which WriteLog tolerates.
    ''' </summary>
    Private m_Logger As ElsymLogger.ThreadLogger

#Region " IBTConnector Interface "

#Region " Methods "

    Private Sub IBTConnector_ExecuteOrders(ByVal Orders As BridgeTraderInterfaces.IOrders) Implements IBTConnector.ExecuteOrders

        Dim requestCount As Int32 = 0

        ' The Count = 1 test runs first, so a one-item independent collection also gives a single
        ' request. Group open, group close and close collections are sent as one request, because
        ' their branches below walk every member.
        If Orders.Count = 1 OrElse _
           TypeOf Orders Is BridgeTraderInterfaces.IOrdersGroupOpen OrElse _
           TypeOf Orders Is BridgeTraderInterfaces.IOrdersGroupClose OrElse _
           TypeOf Orders Is BridgeTraderInterfaces.IOrdersClose Then
            requestCount = 1
        ElseIf TypeOf Orders Is BridgeTraderInterfaces.IOrdersIndependent Then
            ' Each independent order is sent and deserialized on its own, so one failing order
            ' does not stop the ones after it.
            requestCount = Orders.Count
        End If

        ' An unrecognised collection with more than one order is rejected before anything is sent,
        ' and no results are deserialized for it.
        If requestCount = 0 Then
            Throw New Exception("Orders collection type not supported")
        End If

        Dim lastIndex As Int32 = requestCount - 1

        For i As Int32 = 0 To lastIndex

            ' For single-request collections only item 0 picks the branch below; the other members
            ' are read from Orders itself.
            Dim orderItem As BridgeTraderInterfaces.IOrder = Orders(i)

            ' Both values are reset for each request, so DeserializeResults never sees a reply or
            ' error left over from an earlier order.
            Dim result As String = ""
            Dim executeError As Exception = Nothing
            Try
                Dim data As String = "SessionID --> " & Me.SessionID

                ' An order that already has a result is refused unless its SuccessCode is 2. The
                ' exception is caught below and reported through DeserializeResults with an empty
                ' reply.
                If orderItem.ExecutionResult IsNot Nothing AndAlso orderItem.ExecutionResult.SuccessCode <> 2 Then
                    Throw New Exception("Order already executed")
                End If

                ' Scratch nullable reused to test optional overrides before they are written.
                Dim dw As Double?

                If TypeOf orderItem Is BridgeTraderInterfaces.IOrderOpenOption Or _
                   TypeOf orderItem Is BridgeTraderInterfaces.IOrderOpenSpot Then

                    Dim openOrder As BridgeTraderInterfaces.IOrderOpen
                    openOrder = CType(orderItem, BridgeTraderInterfaces.IOrderOpen)
                    ' The order type is sent as the integer that GetPositionType derives from the
                    ' order type together with its time in force.
                    data &= vbCrLf & "OrderType        --> " & CInt(GetPositionType(openOrder.OrderType, openOrder.TimeInForce))
                    data &= vbCrLf & "Symbol           --> " & openOrder.Symbol
                    ' Throughout the payload, FormatNullableDouble receives 0.0 as its second
                    ' argument for nullable prices and amounts.
                    data &= vbCrLf & "AssignPrice() --> " & FormatNullableDouble(openOrder.RequestedPrice, 0.0)
                    data &= vbCrLf & "Quantity         --> " & openOrder.Quantity
                    data &= vbCrLf & "PersonNumber     --> " & openOrder.PersonNumber
                    data &= vbCrLf & "BuyIndicator     --> " & CInt(openOrder.BuyIndicator)

                    ' One request carries the whole group, so after the first order's fields every
                    ' member's person number and quantity is listed.
                    If TypeOf Orders Is BridgeTraderInterfaces.IOrdersGroupOpen Then

                        data &= vbCrLf & "GroupNumber --> " & CType(Orders, BridgeTraderInterfaces.IOrdersGroupOpen).GroupNumber
                        For Each groupOrder As BridgeTraderInterfaces.IOrderOpen In Orders
                            data &= vbCrLf &
                                    "PersonNumber --> " & groupOrder.PersonNumber &
                                    " Quantity     --> " & groupOrder.Quantity
                        Next

                    End If

                    ' A contingent leg is written only when its TimeInForce is set; its type is
                    ' fixed to StopLimit here and to Limit for the limit leg.
                    If openOrder.ContingentStop.TimeInForce <> BridgeTraderTimeInForce.undefined Then
                        data &= vbCrLf & "OrderType   --> " & CInt(GetPositionType(BridgeTraderOrderType.StopLimit, openOrder.ContingentStop.TimeInForce))
                        data &= vbCrLf & "Price  _----> " & FormatNullableDouble(openOrder.ContingentStop.RequestedPrice, 0.0)
                    End If

                    If openOrder.ContingentLimit.TimeInForce <> BridgeTraderTimeInForce.undefined Then
                        data &= vbCrLf & "OrderType   --> " & CInt(GetPositionType(BridgeTraderOrderType.Limit, openOrder.ContingentLimit.TimeInForce))
                        data &= vbCrLf & "Price       --> " & FormatNullableDouble(openOrder.ContingentLimit.RequestedPrice, 0.0)
                    End If

                    dw = openOrder.CommissionOverride
                    If dw.HasValue Then
                        data &= vbCrLf & "TradeOrderTotalCommission --> " & FormatNullableDouble(openOrder.CommissionOverride, 0.0)
                    End If

                    If openOrder.ClerkOverride IsNot Nothing AndAlso openOrder.ClerkOverride.Length > 0 Then
                        data &= vbCrLf & "ClerkOverride --> " & openOrder.ClerkOverride
                    End If

                    dw = openOrder.ContractSizeOverride
                    ' Comparing a nullable that holds Nothing yields Nothing, which If treats as
                    ' False. So an unset override is skipped, 0 is written, and -1 is skipped.
                    If dw >= 0 Then
                        data &= vbCrLf & "ContractSizeOverride --> " & FormatNullableDouble(openOrder.ContractSizeOverride, 0.0)
                    End If

                    ' Spot and option orders add marker keys that carry no value.
                    If TypeOf orderItem Is BridgeTraderInterfaces.IOrderOpenSpot Then
                        data &= vbCrLf & "Spot --> "
                        data &= vbCrLf & "Details --> "
                    End If

                    If TypeOf orderItem Is BridgeTraderInterfaces.IOrderOpenOption Then

                        Dim optionOrder As BridgeTraderInterfaces.IOrderOpenOption
                        optionOrder = CType(orderItem, BridgeTraderInterfaces.IOrderOpenOption)

                        data &= vbCrLf & "Strike --> " & FormatNullableDouble(optionOrder.Strike, 0.0)
                        data &= vbCrLf & "OptionType --> " & CInt(optionOrder.OptionType)
                        data &= vbCrLf & "ExpireDate --> " & FormatDate(optionOrder.ExpireDate)
                        data &= vbCrLf & "Option --> "
                        data &= vbCrLf & "Details --> "

                        ' HedgeType is written only when it differs from None.
                        If Not optionOrder.HedgeType = FxBPricesInterfaces.HedgeType.None Then
                            data &= vbCrLf & "HedgeType --> " & CInt(optionOrder.HedgeType)
                        End If

                    End If

                ElseIf TypeOf Orders Is BridgeTraderInterfaces.IOrdersClose Then

                    ' This branch runs only for collections implementing IOrdersClose; a group
                    ' close is recognised inside it. Type, clerk and commission come from the
                    ' collection, not from the individual orders.
                    If TypeOf Orders Is BridgeTraderInterfaces.IOrdersGroupClose Then
                        data &= vbCrLf & "GroupNumber --> " & CType(Orders, BridgeTraderInterfaces.IOrdersGroupClose).GroupNumber
                    End If

                    data &= vbCrLf & "OrderType   --> " &
                        CInt(GetPositionType(CType(Orders, BridgeTraderInterfaces.IOrdersClose).OrderType, CType(Orders, BridgeTraderInterfaces.IOrdersClose).TimeInForce))

                    data &= vbCrLf & "CloseOrders --> "

                    ' A blank clerk is omitted, and a present one is trimmed before it is sent.
                    If Not IsNullOrWhiteSpace(CType(Orders, BridgeTraderInterfaces.IOrdersClose).ClerkOverride) Then
                        data &= vbCrLf & "Clerk --> " & CType(Orders, BridgeTraderInterfaces.IOrdersClose).ClerkOverride.Trim
                    End If

                    dw = CType(Orders, BridgeTraderInterfaces.IOrdersClose).CommissionOverride
                    If dw.HasValue Then
                        data &= vbCrLf & "OrderTotalCommission --> " & FormatNullableDouble(CType(Orders, BridgeTraderInterfaces.IOrdersClose).CommissionOverride, 0.0)
                    End If

                    ' Each member becomes one ";"-terminated segment on its own line. Close items
                    ' carry quantity and price, cancel items are marked "Cancel", and any other
                    ' item type is skipped without error.
                    For Each groupItem As BridgeTraderInterfaces.IOrder In Orders

                        If TypeOf groupItem Is BridgeTraderInterfaces.IOrderClose Then

                            Dim closeItem As BridgeTraderInterfaces.IOrderClose
                            closeItem = CType(groupItem, BridgeTraderInterfaces.IOrderClose)
                            data &= vbCrLf & "OpenTransactionNumber     --> "
                            data &= closeItem.OpenTransactionNumber
                            ' A missing quantity is sent as the key with an empty value rather
                            ' than being left out.
                            If closeItem.Quantity.HasValue Then
                                data &= " Quantity                 --> " & closeItem.Quantity
                            Else
                                data &= " Quantity     --> "
                            End If
                            data &= " RequestedPrice           --> " & FormatNullableDouble(closeItem.RequestedPrice, 0.0)
                            data &= " ;"

                        ElseIf TypeOf groupItem Is BridgeTraderInterfaces.IOrderCancel Then

                            Dim cancelItem As BridgeTraderInterfaces.IOrderCancel
                            cancelItem = CType(groupItem, BridgeTraderInterfaces.IOrderCancel)
                            data &= vbCrLf & "OpenTransactionNumber     --> "
                            data &= cancelItem.OpenTransactionNumber
                            data &= " Cancel"
                            data &= " ;"

                        End If

                    Next

                ElseIf TypeOf orderItem Is BridgeTraderInterfaces.IOrderClose Then

                    Dim closeOrder As BridgeTraderInterfaces.IOrderClose
                    closeOrder = CType(orderItem, BridgeTraderInterfaces.IOrderClose)

                    ' Handles a lone close order that did not arrive inside a close collection.
                    data &= vbCrLf & "OrderType   --> " & CInt(GetPositionType(closeOrder.OrderType, closeOrder.TimeInForce))
                    data &= vbCrLf & "Prices --> "
                    data &= vbCrLf & "LimitPrice --> " & FormatNullableDouble(closeOrder.RequestedPrice, 0.0) &
                            " StopPrice --> " & FormatNullableDouble(closeOrder.RequestedPrice, 0.0)

                    ' Here a missing quantity drops the line entirely, unlike the collection form
                    ' above.
                    If closeOrder.Quantity.HasValue Then
                        data &= vbCrLf & " Quantity --> " & closeOrder.Quantity
                    End If

                    data &= vbCrLf & "OpenTransactionNumber --> " & closeOrder.OpenTransactionNumber

                    If Not IsNullOrWhiteSpace(closeOrder.ClerkOverride) Then
                        data &= vbCrLf & "Clerk --> " & closeOrder.ClerkOverride.Trim
                    End If

                    dw = closeOrder.CommissionOverride
                    If dw.HasValue Then
                        data &= vbCrLf & "OrderTotalCommission --> " & FormatNullableDouble(closeOrder.CommissionOverride, 0.0)
                    End If

                ElseIf TypeOf orderItem Is BridgeTraderInterfaces.IOrderCancel Then

                    Dim cancelOrder As BridgeTraderInterfaces.IOrderCancel
                    cancelOrder = CType(orderItem, BridgeTraderInterfaces.IOrderCancel)

                    data &= vbCrLf & "Cancel --> "
                    data &= vbCrLf & "OpenTransactionNumber --> " & cancelOrder.OpenTransactionNumber
                    data &= " Cancel"
                    data &= " ;"

                Else

                    ' Err.Raise surfaces in the Catch below as an exception, so an unknown order
                    ' type is reported through DeserializeResults like any other failure.
                    Err.Raise(-2147211493, ErrorSource, UnknownOrderDescription)

                End If

                ' Extra pairs are appended as key=value. A pair is skipped when its key or value
                ' is empty, its key contains "IF" or "CHR", or its value contains "=" or ";",
                ' which the payload uses as separators. The Contains tests are case-sensitive, so
                ' ("Ref", "A;B") is dropped while ("if", "x") is kept.
                If orderItem.ExtraData.Count > 0 Then
                    For Each extra As KeyValuePair(Of String, String) In orderItem.ExtraData
                        If extra.Key.Length > 0 And extra.Value.Length > 0 _
                            And Not extra.Key.Contains("IF") And Not extra.Value.Contains("=") _
                            And Not extra.Key.Contains("CHR") And Not extra.Value.Contains(";") Then
                            data &= vbCrLf & extra.Key.Trim & "=" & extra.Value.Trim
                        End If
                    Next
                End If

                ' The full payload is logged with notify set before it is posted.
                Me.WriteLog("BTLINK: EO" & data, LogLevel.NOTICE, True)

                Dim errorText As String = ""
                ' The payload is posted to SiteURL under ExecuteOrdersAction. errorText is filled
                ' by the call but not checked here; only the returned string is passed on.
                result = Me.GetWebPage(Me.SiteURL, ExecuteOrdersAction, data, btlGetPost.btlPOST, Me.Timeout, errorText, True)
                Me.WriteLog("result--> " & result, LogLevel.NOTICE, True)

            Catch ex As Exception

                ' Any failure while building or posting is caught and logged, and the exception is
                ' kept so the results can record it.
                Me.WriteLog("BTL execute error", LogLevel.NOTICE, False)
                Me.Trace("BTL execute error", ex, LogLevel.NOTICE)
                executeError = ex

            End Try
            ' Runs after every request, whether it succeeded or failed. The collection must
            ' actually be a COrders, otherwise this cast throws outside the Try and ends the loop.
            CType(Orders, COrders).DeserializeResults(result, executeError, False)

        Next

    End Sub

#End Region

#End Region

#Region " Logger "

#Region " Properties "

    ''' <summary>
    ''' Assigning Nothing turns off all output from WriteLog.
    ''' </summary>
    Public Property Logger() As ElsymLogger.ThreadLogger
        Get
            Return Me.m_Logger
        End Get
        Set(ByVal Value As ElsymLogger.ThreadLogger)
            Me.m_Logger = Value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Forwards the message to the logger's SetState. When no logger is set the call is silently
    ''' dropped, and notify defaults to False.
    ''' </summary>
    Friend Sub WriteLog(ByVal message As String, ByVal level As ElsymLogger.LogLevel, Optional ByVal notify As Boolean = False)
        If Me.m_Logger IsNot Nothing Then Me.m_Logger.SetState(message, level, notify)
    End Sub

#End Region

#End Region

End Class
