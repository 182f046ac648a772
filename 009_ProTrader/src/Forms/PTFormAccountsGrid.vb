Imports BridgeTraderInterfaces
Imports ProTrader.Controls

Namespace Forms

    ''' <summary>
    ''' The base of the account screens (Accounts, Account summary, Open positions, Closed and
    ''' cancelled positions): a price window whose rows come from an account. rowData gives a
    ''' position's cells under the open positions grid's column names.
    ''' </summary>
    Public MustInherit Class PTFormAccountsGrid
        Inherits PTFormPrices

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)
        End Sub

        ''' <summary>
        ''' The cells of an open position or pending order. Buy/sell, type and status hold string
        ''' keys (their columns show the text); the price cells of a pending order stay empty.
        ''' </summary>
        Protected Function rowData(ByVal pos As IBTOpenPosition) As PTGridRow
            Dim row As New PTGridRow
            row("pos") = pos
            row("pos_number") = CInt(pos.PositionNumber)
            row("col.order.number") = CInt(pos.OrderNumber)
            If Main.Main.ptApplication.ShowClientOrderID Then row("col.client.order.id") = pos.ClientOrderID
            row("col.account") = pos.AccountNumber
            row("col.order.date") = pos.OrderDate
            row("col.product") = If(Models.Application.ApplicationModel.SymbolLongName(pos.Product), pos.Product)
            row("col.buy.or.sell") = If(pos.isBuy, "lbl.order.buy", "lbl.order.sell")
            If pos.isSpot Then
                row("col.type") = "lbl.order.type.cash"
            Else
                row("col.expiry") = pos.ExpirationDate
                If pos.isOption Then
                    row("strike_precision") = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(pos.Product, pos.ExpirationDate)
                    row("col.strike") = pos.Strike
                    row("col.type") = If(pos.isPut, "lbl.order.type.put", "lbl.order.type.call")
                Else
                    row("col.type") = "lbl.order.type.forward"
                End If
            End If
            row("col.order.type") = Utilities.Format.FormatOrderType(pos)
            row("col.quantity") = CInt(pos.Quantity)
            row("col.contract.size") = pos.ContractSize
            row("col.total.qty") = CStr(pos.Quantity * pos.ContractSize)
            row("col.currency") = pos.BaseCurrency
            row("col.status") = If(pos.isPending, "lbl.order.status.pending", "lbl.order.status.open")
            If pos.RequestedPrice.HasValue Then row("label.spotatopen.price.titlecase") = pos.RequestedPrice.Value
            If Not pos.isPending Then
                row("col.filled") = pos.Filled
                row("col.filled.exchange.rate") = pos.OpenExchangeRate
                row("col.cost") = pos.Cost
                row("col.offset") = pos.Offset
                row("col.offset.exchange.rate") = pos.OffsetExchangeRate
                row("col.net") = pos.Net
                row("col.unrealised.pl") = pos.PnL
            End If
            Return row
        End Function

    End Class

End Namespace
