Imports BridgeTraderInterfaces

Namespace Base

    ''' <summary>What the server's position type of an order (its text, such as "LimitGTC") stands for.</summary>
    Public Module PTPosition

        ''' <summary>The order type and time in force of the position type; Unknown for a text that names none.</summary>
        Public Sub GetOrderTypeAndTimeInForceFromString(ByVal text As String, ByRef orderType As BridgeTraderOrderType, ByRef timeInForce As BridgeTraderTimeInForce)
            Dim positionType As BridgeTraderPositionType
            If Not [Enum].TryParse(text, True, positionType) Then positionType = BridgeTraderPositionType.Unknown
            orderType = modBridgeTraderHelper.GetOrderType(positionType)
            timeInForce = modBridgeTraderHelper.GetTimeInForce(positionType)
        End Sub

    End Module

End Namespace
