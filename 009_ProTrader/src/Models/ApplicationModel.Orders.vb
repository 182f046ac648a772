Imports BridgeTraderInterfaces

Namespace Global.Models.Application

    Partial Public Class ApplicationModel

        Public Shared ReadOnly Property OrderBuilderInstance As New OrderBuilder

    End Class

    ''' <summary>The orders the screens send on a position of the account: its cancel or its close.</summary>
    Public Class OrderBuilder

        ''' <summary>Cancels the waiting order of that number.</summary>
        Public Function GetCancelOrder(ByVal orderNumber As Integer) As IOrderCancel
            Dim order As IOrderCancel = New COrderCancel
            order.OpenTransactionNumber = CStr(orderNumber)
            Return order
        End Function

        ''' <summary>Closes quantity of the position of order orderNumber at market, asking the price.</summary>
        Public Function GetCloseOrder(ByVal quantity As Integer, ByVal orderNumber As Integer, ByVal requestedPrice As Double) As IOrderClose
            Dim order As IOrderClose = New COrderClose
            order.OpenTransactionNumber = CStr(orderNumber)
            order.OrderType = BridgeTraderOrderType.MarketOrder
            order.Quantity = quantity
            order.RequestedPrice = requestedPrice
            Return order
        End Function

    End Class

End Namespace
