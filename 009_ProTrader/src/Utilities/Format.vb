Imports System.Globalization
Imports BridgeTraderInterfaces

Namespace Utilities

    ''' <summary>
    ''' Prices and amounts as the screens show them, in the invariant culture. Prices take their
    ''' symbol's decimals; other amounts are grouped by thousands.
    ''' </summary>
    Public Module Format

        ''' <param name="groupDigits">True groups the whole part by thousands.</param>
        Public Function FormatPrice(ByVal value As Double, ByVal symbol As String, ByVal groupDigits As Boolean) As String
            Dim decimals As Integer = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol)
            Return DoubleToStr(value, If(groupDigits, DecimalFormatString(decimals), PlainFormatString(decimals)))
        End Function

        Public Function PriceFormatString(ByVal symbol As String) As String
            Return PlainFormatString(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol))
        End Function

        Public Function FormatNonPriceValue(ByVal value As Double) As String
            Return DoubleToStr(value, NonPriceValueFormatString(value))
        End Function

        ''' <summary>Whole amounts show no decimals, others two.</summary>
        Public Function NonPriceValueFormatString(ByVal value As Double) As String
            Return DecimalFormatString(If(value = Math.Truncate(value), 0, 2))
        End Function

        ''' <summary>A custom format grouping thousands with the given decimals: 2 gives "#,##0.00".</summary>
        Public Function DecimalFormatString(ByVal decimals As Integer) As String
            Return "#,##" & PlainFormatString(decimals)
        End Function

        Public Function FormatValueWithDecimals(ByVal value As Double, ByVal decimals As Integer) As String
            Return DoubleToStr(value, DecimalFormatString(decimals))
        End Function

        Public Function DoubleToStr(ByVal value As Double, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The price rounded to its symbol's decimals.</summary>
        Public Function RoundPrice(ByVal value As Double, ByVal symbol As String) As Double
            Return Math.Round(value, Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol), MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>A position's order type, with its time in force when it has one: "Limit, Good until cancelled".</summary>
        Public Function FormatOrderType(ByVal position As IBTPosition) As String
            Dim orderType As BridgeTraderOrderType
            Dim timeInForce As BridgeTraderTimeInForce
            Dim positionType As String = CType(position, CBTPosition).orderTypeStr
            Base.PTPosition.GetOrderTypeAndTimeInForceFromString(positionType, orderType, timeInForce)
            Dim key As String
            Select Case orderType
                Case BridgeTraderOrderType.MarketOrder : key = "lbl.order.market"
                Case BridgeTraderOrderType.LimitOrder : key = "lbl.order.limit"
                Case BridgeTraderOrderType.StopOrder, BridgeTraderOrderType.MarketIfTouched : key = "lbl.order.stop"
                Case Else : Return positionType
            End Select
            Dim text As String = Main.Main.Strings.GetValue(key)
            If timeInForce = BridgeTraderTimeInForce.GTC Then text &= ", " & Main.Main.Strings.GetValue("lbl.order.good.until.cancel")
            Return text
        End Function

        ''' <summary>A position in one line for its row's tool tip: number, side, quantity, product and fill; empty for none.</summary>
        Public Function FormatToolTip(ByVal position As IBTPosition) As String
            If position Is Nothing Then Return String.Empty
            Dim strings As Strings.PTStrings = Main.Main.Strings
            Dim text As String = strings.GetValue("lbl.order.number") & " " & position.OrderNumber & ": " &
                strings.GetValue(If(position.isBuy, "lbl.order.buy", "lbl.order.sell")) & " " & position.Quantity & " " & position.Product
            If position.isFilled Then text &= " " & strings.GetValue("lbl.at.symbol") & " " & FormatPrice(position.Filled, position.Product, False)
            Return text
        End Function

        Private Function PlainFormatString(ByVal decimals As Integer) As String
            Return If(decimals > 0, "0." & New String("0"c, decimals), "0")
        End Function

    End Module

End Namespace
