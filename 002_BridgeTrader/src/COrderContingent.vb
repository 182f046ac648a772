' Contingent leg of an order, holding a requested price and a time in force behind
' IOrderContingent. COrder.ClearParams treats a leg whose time in force is undefined as unset and
' removes it before serializing.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports BridgeTraderInterfaces

<JsonObject(MemberSerialization:=MemberSerialization.OptIn), DataContract()> _
Public Class COrderContingent : Implements IOrderContingent
    <DataMember(Name:="requested_price"), JsonRequired()> _
    Private _requestedPrice As Double? = Nothing
    <DataMember(Name:="time_in_force", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> _
    Private _timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.undefined

    Private Property RequestedPrice() As Double? Implements BridgeTraderInterfaces.IOrderContingent.RequestedPrice
        Get
            Return _requestedPrice
        End Get
        Set(ByVal Value As Double?)
            _requestedPrice = Value
        End Set
    End Property
    Private Property TimeInForce() As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements BridgeTraderInterfaces.IOrderContingent.TimeInForce
        Get
            Return _timeInForce
        End Get
        Set(ByVal Value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
            _timeInForce = Value
        End Set
    End Property
End Class
