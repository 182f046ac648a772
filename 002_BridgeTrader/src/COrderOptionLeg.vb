Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Runtime.Serialization

''' <summary>
''' Represents one option leg of an order as a plain data object that Json.NET and DataContract
''' serializers can both read and write, under the JSON names given in each field's DataMember
''' attribute. Under MemberSerialization.OptIn only the fields carrying DataMember are serialized,
''' and StringEnumConverter writes the option type and buy indicator as enum names rather than
''' numbers. Callers read and change the leg's values through IOrderOptionLeg. The owning multileg
''' numbers the leg through SetLegID and attaches the outcome through SetExecutionResult once the
''' order has run.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class COrderOptionLeg : Implements IOrderOptionLeg
    ''' <summary>
    ''' Zero until the owning multileg numbers the leg, and zero is not written.
    ''' </summary>
    <DataMember(Name:="legID", EmitDefaultValue:=False)> Private _Id As Integer
    ''' <summary>
    ''' New legs default to a Call bought.
    ''' </summary>
    <DataMember(Name:="option_type")> <JsonRequired()> <JsonConverter(GetType(StringEnumConverter))> Private _OptionType As BridgeTraderOptionType = BridgeTraderOptionType.Call
    ''' <summary>
    ''' With EmitDefaultValue False, a strike, delta or vol of 0 is left out of the output, so
    ''' reading the leg back gives 0 again and cannot tell zero apart from absent.
    ''' </summary>
    <DataMember(Name:="strike", EmitDefaultValue:=False)> Private _Strike As Double
    ''' <summary>
    ''' Has no EmitDefaultValue False, so the date is always written; a leg whose date was never set
    ''' serializes Date's default value.
    ''' </summary>
    <JsonRequired()> <DataMember(Name:="expire_date")> Private _ExpireDate As Date

    ''' <summary>
    ''' A Nothing cutoff is omitted from output, because Nothing is a String's default value.
    ''' </summary>
    <DataMember(Name:="cutoff", EmitDefaultValue:=False)> Private _ExpireCutTime As String
    <DataMember(Name:="delta", EmitDefaultValue:=False)> Private _Delta As Double
    <DataMember(Name:="vol", EmitDefaultValue:=False)> Private _Vol As Double
    <JsonRequired()> <JsonConverter(GetType(StringEnumConverter))> <DataMember(Name:="buyind")> Private _BuyIndicator As BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.Buy

    ''' <summary>
    ''' qty, expire_date, option_type and buyind must be present in JSON or deserialization fails.
    ''' </summary>
    <JsonRequired()> <DataMember(Name:="qty")> Private _Qty As Integer
    ''' <summary>
    ''' Nullable so that "no price requested" stays distinct from a price of 0; only Nothing counts
    ''' as the default here, so a requested price of 0 is still written.
    ''' </summary>
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)> Private _RequestedPrice As Double?
    ''' <summary>
    ''' Stays Nothing, and is therefore not written, until SetExecutionResult runs or the incoming
    ''' JSON carries a results member.
    ''' </summary>
    <DataMember(Name:="results", EmitDefaultValue:=False)> Private _Result As COrderResult

    Public Sub New()
        ' Keeps the requested price unset for new legs, so a leg built in code sends no
        ' requested_price until one is assigned.
        _RequestedPrice = Nothing
    End Sub

    ''' <summary>
    ''' These members are private and reachable only through IOrderOptionLeg.
    ''' </summary>
    Private Property BuyIndicator As BridgeTraderBuyIndicator Implements IOrderOptionLeg.BuyIndicator
        Get
            Return Me._BuyIndicator
        End Get
        Set(value As BridgeTraderBuyIndicator)
            _BuyIndicator = value
        End Set
    End Property

    Private Property Delta As Double Implements IOrderOptionLeg.Delta
        Get
            Return _Delta
        End Get
        Set(value As Double)
            _Delta = value
        End Set
    End Property

    ''' <summary>
    ''' The field is a COrderResult, so another IOrderResult implementation throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub SetExecutionResult(ByRef Result As IOrderResult)
        _Result = Result
    End Sub

    Private ReadOnly Property ExecutionResult As IOrderResult Implements IOrderOptionLeg.ExecutionResult
        Get
            ' Returns Nothing while no result has been attached, which callers must allow for
            ' before reading execution details.
            Return _Result
        End Get
    End Property

    Private Property ExpireDate As Date Implements IOrderOptionLeg.ExpireDate
        Get
            Return _ExpireDate
        End Get
        Set(value As Date)
            _ExpireDate = value
        End Set
    End Property

    Private Property ExpireCuttime As String Implements IOrderOptionLeg.ExpireCuttime
        Get
            Return _ExpireCutTime
        End Get
        Set(value As String)
            _ExpireCutTime = value
        End Set
    End Property

    ''' <summary>
    ''' Friend and write-only so that only the owning multileg assigns the 1-based position.
    ''' </summary>
    Friend WriteOnly Property SetLegID As Integer
        Set(value As Integer)
            _Id = value
        End Set

    End Property

    ''' <summary>
    ''' Reads 0 for a leg that has not been numbered yet, including a leg deserialized from JSON
    ''' without legID.
    ''' </summary>
    Private ReadOnly Property LegID As Integer Implements IOrderOptionLeg.LegID
        Get
            Return _Id
        End Get
    End Property


    Private Property OptionType As BridgeTraderOptionType Implements IOrderOptionLeg.OptionType
        Get
            Return Me._OptionType
        End Get
        Set(value As BridgeTraderOptionType)
            _OptionType = value
        End Set
    End Property

    ''' <summary>
    ''' A quantity of 0 is still serialized, because this field does not set EmitDefaultValue False.
    ''' </summary>
    Private Property Quantity As Integer Implements IOrderOptionLeg.Quantity
        Get
            Return Me._Qty
        End Get
        Set(value As Integer)
            _Qty = value
        End Set
    End Property

    Private Property RequestedPrice As Double? Implements IOrderOptionLeg.RequestedPrice
        Get
            Return _RequestedPrice
        End Get
        Set(value As Double?)
            _RequestedPrice = value
        End Set
    End Property

    Private Property Strike As Double Implements IOrderOptionLeg.Strike
        Get
            Return _Strike
        End Get
        Set(value As Double)
            _Strike = value
        End Set
    End Property


    Private Property Volatility As Double Implements IOrderOptionLeg.Volatility
        Get
            Return _Vol
        End Get
        Set(value As Double)
            _Vol = value
        End Set
    End Property


End Class
