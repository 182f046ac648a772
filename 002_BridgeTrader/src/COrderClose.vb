' Close order for an open transaction that adds overrides, quantity, requested price, tolerance,
' order type and time in force to the COrder fields. Each is reachable only through IOrderClose.
' Nullable members holding Nothing are omitted on output because EmitDefaultValue is False.
' Json.NET writes the order type and time in force as enum names, not numbers.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports BridgeTraderInterfaces

<JsonObject(MemberSerialization:=MemberSerialization.OptIn), DataContract()> _
Public Class COrderClose : Inherits COrder : Implements IOrderClose
    <DataMember(Name:="clerk_override", EmitDefaultValue:=False)> _
    Private _clerkOverride As String = Nothing
    <DataMember(Name:="commission_override", EmitDefaultValue:=False)> _
    Private _commissionOverride As Double? = Nothing
    <DataMember(Name:="open_transaction_number"), JsonRequired()> _
    Private _openTransactionNumber As String
    <DataMember(Name:="order_type"), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> _
    Private _orderType As BridgeTraderInterfaces.BridgeTraderOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.market
    <DataMember(Name:="qty", EmitDefaultValue:=False)> _
    Private _quantity As Integer? = Nothing
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)> _
    Private _requestedPrice As Double? = Nothing
    <DataMember(Name:="requested_price_tolerance", EmitDefaultValue:=False)> _
    Private _requestedPriceTolerance As Double? = Nothing
    <DataMember(Name:="time_in_force", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> _
    Private _timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.undefined

    Public Sub New()
        ' MyBase.New creates the base lock before this class sets its own defaults.
        MyBase.New()

        InitDefaults()
    End Sub
    Private Sub InitDefaults()
        _openTransactionNumber = ""
    End Sub
    <OnDeserializing()> _
    Private Sub OnDeserializingMethod(ByVal context As StreamingContext)
        InitDefaults()
    End Sub

    Private Property ClerkOverride() As String Implements BridgeTraderInterfaces.IOrderClose.ClerkOverride
        Get
            Return _clerkOverride
        End Get
        Set(ByVal Value As String)
            _clerkOverride = Value
        End Set
    End Property
    Private Property CommissionOverride() As Double? Implements BridgeTraderInterfaces.IOrderClose.CommissionOverride
        Get
            Return _commissionOverride
        End Get
        Set(ByVal Value As Double?)
            _commissionOverride = Value
        End Set
    End Property
    Private Property OpenTransactionNumber() As String Implements BridgeTraderInterfaces.IOrderClose.OpenTransactionNumber
        Get
            Return _openTransactionNumber
        End Get
        Set(ByVal Value As String)
            _openTransactionNumber = Value
        End Set
    End Property
    Private Property OrderType() As BridgeTraderInterfaces.BridgeTraderOrderType Implements BridgeTraderInterfaces.IOrderClose.OrderType
        Get
            Return _orderType
        End Get
        Set(ByVal Value As BridgeTraderInterfaces.BridgeTraderOrderType)
            _orderType = Value
        End Set
    End Property
    Private Property Quantity() As Integer? Implements BridgeTraderInterfaces.IOrderClose.Quantity
        Get
            Return _quantity
        End Get
        Set(ByVal Value As Integer?)
            _quantity = Value
        End Set
    End Property
    Private Property RequestedPrice() As Double? Implements BridgeTraderInterfaces.IOrderClose.RequestedPrice
        Get
            Return _requestedPrice
        End Get
        Set(ByVal Value As Double?)
            _requestedPrice = Value
        End Set
    End Property
    Private Property RequestedPriceTolerance() As Double? Implements BridgeTraderInterfaces.IOrderClose.RequestedPriceTolerance
        Get
            Return _requestedPriceTolerance
        End Get
        Set(ByVal Value As Double?)
            _requestedPriceTolerance = Value
        End Set
    End Property
    Private Property TimeInForce() As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements BridgeTraderInterfaces.IOrderClose.TimeInForce
        Get
            Return _timeInForce
        End Get
        Set(ByVal Value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
            _timeInForce = Value
        End Set
    End Property
End Class
