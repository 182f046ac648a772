' Defines the serializable payload for opening an order, plus a subclass that adds option fields
' such as strike, expiry, delta and hedging data. Each value sits in a private field tagged for
' both the data-contract serializer and Newtonsoft.Json. Callers reach it only through explicit
' interface properties, so they read and write it via IOrderOpen or IOrderOpenOption references.
' The field attributes decide the wire format: DataMember names become the keys, enums travel as
' strings in JSON, JsonRequired fields must be present when deserializing, and EmitDefaultValue
' off drops unset values. Beyond plain storage, the only logic is lazy creation of the contingent
' orders and casts that pin interface values to concrete classes.
Option Explicit On
Option Compare Binary

Imports System.Runtime.Serialization
Imports BridgeTraderInterfaces
Imports Newtonsoft.Json
Imports FxBPricesInterfaces

''' <summary>
''' Opt-in serialization means only the DataMember-tagged fields are written; the private interface
''' properties carry no such attribute, so the fields define the payload and the interface defines
''' the API.
''' </summary>
<DataContract()> <JsonObject(MemberSerialization.OptIn)> Public Class COrderOpen
    Inherits COrder
    Implements IOrderOpen

    ''' <summary>
    ''' JsonRequired makes Newtonsoft deserialization fail when "buyind" is absent, but the key may
    ''' still be present with NotSet, so presence alone does not prove a side was chosen.
    ''' </summary>
    <DataMember(Name:="buyind")> <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), JsonRequired()> Private m_buyind As BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.NotSet
    Private Property IOrderOpen_BuyIndicator() As BridgeTraderBuyIndicator Implements IOrderOpen.BuyIndicator
        Get
            Return Me.m_buyind
        End Get
        Set(ByVal Value As BridgeTraderBuyIndicator)
            Me.m_buyind = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing unless assigned; with EmitDefaultValue off, Nothing is left out of the output
    ''' rather than written as null.
    ''' </summary>
    <DataMember(Name:="clerk_override", Emitdefaultvalue:=False)> Private m_clerkOverride As String
    Private Property IOrderOpen_ClerkOverride() As String Implements IOrderOpen.ClerkOverride
        Get
            Return Me.m_clerkOverride
        End Get
        Set(ByVal Value As String)
            Me.m_clerkOverride = Value
        End Set
    End Property

    ''' <summary>
    ''' Nullable so "no override" (Nothing, omitted on output) stays distinct from an override of 0,
    ''' which is a non-default Double? and is written.
    ''' </summary>
    <DataMember(Name:="commission_override", EmitDefaultValue:=False)> Private m_commission_override As Double? = Nothing
    Private Property IOrderOpen_CommissionOverride() As Double? Implements IOrderOpen.CommissionOverride
        Get
            Return Me.m_commission_override
        End Get
        Set(ByVal Value As Double?)
            Me.m_commission_override = Value
        End Set
    End Property

    ''' <summary>
    ''' Omitted from output while Nothing, but any read through the interface getter creates an
    ''' empty instance, after which cont_lim is always serialized.
    ''' </summary>
    <DataMember(Name:="cont_lim", EmitDefaultValue:=False)> Private m_conditional_limit As COrderContingent
    Private Property IOrderOpen_ContingentLimit() As IOrderContingent Implements IOrderOpen.ContingentLimit
        Get
            ' Lazy creation lets callers fill in the contingent order without a null check; the
            ' side effect is that merely reading the property changes later serialized output.
            If Me.m_conditional_limit Is Nothing Then Me.m_conditional_limit = New COrderContingent
            Return Me.m_conditional_limit
        End Get
        Set(ByVal Value As IOrderContingent)
            ' The cast requires a COrderContingent, so any other IOrderContingent implementation
            ' raises InvalidCastException; Nothing clears the field and the next read recreates an
            ' empty one.
            Me.m_conditional_limit = CType(Value, COrderContingent)
        End Set
    End Property

    <DataMember(Name:="cont_stp", EmitDefaultValue:=False)> Private m_conditional_stop As COrderContingent
    Private Property IOrderOpen_ContingentStop() As IOrderContingent Implements IOrderOpen.ContingentStop
        Get
            ' Same lazy creation as the limit side, so reading ContingentStop also makes cont_stp
            ' appear in output.
            If Me.m_conditional_stop Is Nothing Then Me.m_conditional_stop = New COrderContingent
            Return Me.m_conditional_stop
        End Get
        Set(ByVal Value As IOrderContingent)
            Me.m_conditional_stop = CType(Value, COrderContingent)
        End Set
    End Property

    ''' <summary>
    ''' Not JsonRequired, unlike buyind, so JSON without "order_type" deserializes and leaves the
    ''' initial NotSet.
    ''' </summary>
    <DataMember(Name:="order_type")> <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private m_order_type As BridgeTraderOrderType = BridgeTraderOrderType.NotSet
    Private Property IOrderOpen_OrderType() As BridgeTraderOrderType Implements IOrderOpen.OrderType
        Get
            Return Me.m_order_type
        End Get
        Set(ByVal Value As BridgeTraderOrderType)
            Me.m_order_type = Value
        End Set
    End Property

    ''' <summary>
    ''' The "" initializer applies to new objects and to Json.NET, which runs the constructor; the
    ''' data-contract serializer skips field initializers, so a missing member there leaves Nothing.
    ''' </summary>
    <DataMember(Name:="person_number")> <JsonRequired()> Private m_person_number As String = ""
    Private Property IOrderOpen_PersonNumber() As String Implements IOrderOpen.PersonNumber
        Get
            Return Me.m_person_number
        End Get
        Set(ByVal Value As String)
            Me.m_person_number = Value
        End Set
    End Property

    ''' <summary>
    ''' Required in JSON and never omitted on output; no range check is made, so zero or negative
    ''' quantities are stored as given.
    ''' </summary>
    <DataMember(Name:="qty")> <JsonRequired()> Private m_qty As Integer
    Private Property IOrderOpen_Quantity() As Integer Implements IOrderOpen.Quantity
        Get
            Return Me.m_qty
        End Get
        Set(ByVal Value As Integer)
            Me.m_qty = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no requested price and is omitted; the tolerance below is stored independently
    ''' and not checked against it here.
    ''' </summary>
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)> Private m_requested_price As Double? = Nothing
    Private Property IOrderOpen_RequestedPrice() As Double? Implements IOrderOpen.RequestedPrice
        Get
            Return Me.m_requested_price
        End Get
        Set(ByVal Value As Double?)
            Me.m_requested_price = Value
        End Set
    End Property

    <DataMember(Name:="requested_price_tolerance", EmitDefaultValue:=False)> Private m_requested_price_tolerance As Double? = Nothing
    Private Property IOrderOpen_RequestedPriceTolerance() As Double? Implements IOrderOpen.RequestedPriceTolerance
        Get
            Return Me.m_requested_price_tolerance
        End Get
        Set(ByVal Value As Double?)
            Me.m_requested_price_tolerance = Value
        End Set
    End Property

    ''' <summary>
    ''' Required in JSON, so deserializing an order without "symbol" fails instead of leaving "".
    ''' </summary>
    <DataMember(Name:="symbol")> <JsonRequired()> Private m_symbol As String = ""
    Private Property IOrderOpen_Symbol() As String Implements IOrderOpen.Symbol
        Get
            Return Me.m_symbol
        End Get
        Set(ByVal Value As String)
            Me.m_symbol = Value
        End Set
    End Property

    <DataMember(Name:="contract_size_override", EmitDefaultValue:=False)> Private m_contractSizeOverride As Double? = Nothing
    Private Property IOrderOpen_ContractSizeOverride As Double? Implements IOrderOpen.ContractSizeOverride
        Get
            Return Me.m_contractSizeOverride
        End Get
        Set(ByVal value As Double?)
            Me.m_contractSizeOverride = value
        End Set
    End Property

    ''' <summary>
    ''' EmitDefaultValue off drops this value only when it equals the enum's zero member; whether
    ''' that is unset depends on the enum's definition.
    ''' </summary>
    <DataMember(Name:="time_in_force", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private m_time_in_force As BridgeTraderTimeInForce = BridgeTraderTimeInForce.unset
    Private Property IOrderOpen_TimeInForce() As BridgeTraderTimeInForce Implements IOrderOpen.TimeInForce
        Get
            Return Me.m_time_in_force
        End Get
        Set(ByVal Value As BridgeTraderTimeInForce)
            Me.m_time_in_force = Value
        End Set
    End Property
End Class

''' <summary>
''' Derives from COrderOpen, so its output contains every base field plus the option fields below,
''' and the base interface still works on it.
''' </summary>
<DataContract(), JsonObject(MemberSerialization.OptIn)> Public Class COrderOpenOption
    Inherits COrderOpen
    Implements IOrderOpenOption

    ''' <summary>
    ''' Defaults to Call, yet JsonRequired forces incoming JSON to name the option type explicitly.
    ''' </summary>
    <DataMember(Name:="option_type"), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), JsonRequired()> Private m_option_type As BridgeTraderOptionType = BridgeTraderOptionType.Call
    Private Property IOrderOpenOption_OptionType() As BridgeTraderOptionType Implements IOrderOpenOption.OptionType
        Get
            Return Me.m_option_type
        End Get
        Set(ByVal Value As BridgeTraderOptionType)
            Me.m_option_type = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain Double with EmitDefaultValue off: a strike of 0 cannot be told apart from unset and
    ''' is left out of the output.
    ''' </summary>
    <DataMember(Name:="strike", EmitDefaultValue:=False)> Private m_strike As Double
    Private Property IOrderOpenOption_Strike() As Double Implements IOrderOpenOption.Strike
        Get
            Return Me.m_strike
        End Get
        Set(ByVal Value As Double)
            Me.m_strike = Value
        End Set
    End Property

    ''' <summary>
    ''' Required in JSON; without EmitDefaultValue off, an unassigned Date is still written with the
    ''' type's default value.
    ''' </summary>
    <DataMember(Name:="expire_date"), JsonRequired()> Private m_expire_date As Date
    Private Property IOrderOpenOption_ExpireDate() As Date Implements IOrderOpenOption.ExpireDate
        Get
            Return Me.m_expire_date
        End Get
        Set(ByVal Value As Date)
            Me.m_expire_date = Value
        End Set
    End Property

    <DataMember(Name:="cutoff", EmitDefaultValue:=False)> Private m_expire_cutoff As String
    Private Property IOrderOpenOption_ExpireCuttime() As String Implements IOrderOpenOption.ExpireCuttime
        Get
            Return Me.m_expire_cutoff
        End Get
        Set(ByVal Value As String)
            Me.m_expire_cutoff = Value
        End Set
    End Property

    <DataMember(Name:="delta", EmitDefaultValue:=False)> Private m_delta As Double
    Private Property IOrderOpenOption_Delta() As Double Implements IOrderOpenOption.Delta
        Get
            Return Me.m_delta
        End Get
        Set(ByVal Value As Double)
            Me.m_delta = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored under the key "vol" and exposed as Volatility; as with strike, 0 is omitted.
    ''' </summary>
    <DataMember(Name:="vol", EmitDefaultValue:=False)> Private m_delta_vol_override As Double
    Private Property IOrderOpenOption_Volatility() As Double Implements IOrderOpenOption.Volatility
        Get
            Return Me.m_delta_vol_override
        End Get
        Set(ByVal Value As Double)
            Me.m_delta_vol_override = Value
        End Set
    End Property

    ''' <summary>
    ''' Dropped from output when it equals the HedgeType zero member.
    ''' </summary>
    <DataMember(Name:="hedge_type", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private deal_hedgetype As FxBPricesInterfaces.HedgeType
    Private Property IOrderOpenOption_HedgeType() As FxBPricesInterfaces.HedgeType Implements IOrderOpenOption.HedgeType
        Get
            Return Me.deal_hedgetype
        End Get
        Set(ByVal Value As FxBPricesInterfaces.HedgeType)
            Me.deal_hedgetype = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer with EmitDefaultValue off, so a hedge amount of 0 is omitted on output.
    ''' </summary>
    <DataMember(Name:="hedge_amount", EmitDefaultValue:=False)> Private deal_change_amount_for_hedge As Integer
    Private Property IOrderOpenOption_HedgeAmount() As Integer Implements IOrderOpenOption.HedgeAmount
        Get
            Return Me.deal_change_amount_for_hedge
        End Get
        Set(ByVal Value As Integer)
            Me.deal_change_amount_for_hedge = Value
        End Set
    End Property

    <DataMember(Name:="hedge_rate", EmitDefaultValue:=False)> Private deal_change_spot_rate_for_hedge As Double
    Private Property IOrderOpenOption_HedgeRate() As Double Implements IOrderOpenOption.HedgeRate
        Get
            Return Me.deal_change_spot_rate_for_hedge
        End Get
        Set(ByVal Value As Double)
            Me.deal_change_spot_rate_for_hedge = Value
        End Set
    End Property

    <DataMember(Name:="hedge_result", EmitDefaultValue:=False)> Private deal_hedge_result As COrderResult
    ''' <summary>
    ''' The interface exposes the hedge result read-only, so this Friend method is the only writer
    ''' outside deserialization; a non-COrderResult argument throws InvalidCastException, and
    ''' Nothing clears it.
    ''' </summary>
    Friend Sub set_HedgeResult(ByRef newval As IOrderResult)
        Me.deal_hedge_result = CType(newval, COrderResult)
    End Sub
    ''' <summary>
    ''' Returns Nothing until set_HedgeResult runs or the value is deserialized; unlike the
    ''' contingent orders, no empty instance is created.
    ''' </summary>
    Private ReadOnly Property IOrderOpenOption_HedgeResult() As IOrderResult Implements IOrderOpenOption.HedgeResult
        Get
            Return Me.deal_hedge_result
        End Get
    End Property

    <DataMember(Name:="hedge_buyind", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private m_hedge_buyind As Nullable(Of BridgeTraderBuyIndicator) = Nothing
    ''' <summary>
    ''' Public, unlike the other members, so it is reachable on the class as well as via the
    ''' interface; Nothing means no hedge side and is omitted.
    ''' </summary>
    Public Property HedgeBuyIndicator As Nullable(Of BridgeTraderBuyIndicator) Implements IOrderOpenOption.HedgeBuyIndicator
        Get
            Return Me.m_hedge_buyind
        End Get
        Set(value As Nullable(Of BridgeTraderBuyIndicator))
            Me.m_hedge_buyind = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at None; like the other enum fields with EmitDefaultValue off, it is dropped only
    ''' when it equals the enum's zero member.
    ''' </summary>
    <DataMember(Name:="strategy", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private m_opt_strategy As OptionStrategies = OptionStrategies.None
    Private Property IOrderOpenOption_Strategy As OptionStrategies Implements IOrderOpenOption.Strategy
        Get
            Return Me.m_opt_strategy
        End Get
        Set(value As OptionStrategies)
            Me.m_opt_strategy = value
        End Set
    End Property

    ''' <summary>
    ''' As with strike, a barrier of 0 is treated as absent and left out of the output.
    ''' </summary>
    <DataMember(Name:="barrier", EmitDefaultValue:=False)> Private m_barrier As Double
    Private Property IOrderOpenOption_Barrier() As Double Implements IOrderOpenOption.Barrier
        Get
            Return Me.m_barrier
        End Get
        Set(ByVal Value As Double)
            Me.m_barrier = Value
        End Set
    End Property

End Class
