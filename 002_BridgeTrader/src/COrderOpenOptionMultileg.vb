' Holds a multi-leg option order: order-level fields such as person, symbol, order type, time in
' force, overrides and hedge settings, plus a list of option legs, serialized through both
' DataContract and Newtonsoft attributes with opt-in members. Adding, removing, counting and
' indexing legs all go through one lock object. Each leg is given an ID equal to its list position
' plus one, and removal and deserialization renumber every leg to keep that.
' CreateOptionOrderFromLeg combines the order-level fields with one leg's fields into a separate
' single-option order. HasUnknownResults reports whether any leg still lacks an execution result.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Runtime.Serialization

<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class COrderOpenOptionMultileg : Inherits COrder : Implements IOrderOpenOptionMultileg, System.Collections.IEnumerable
    <DataMember(Name:="hedge_type", EmitDefaultValue:=False)> <JsonConverter(GetType(StringEnumConverter))> Private _HedgeType As HedgeType
    <DataMember(Name:="clerk_override", EmitDefaultValue:=False)> Private _ClerkOverride As String
    <DataMember(Name:="commission_override", EmitDefaultValue:=False)> Private _CommissionOverride As Double?
    ''' <summary>
    ''' There is no EmitDefaultValue:=False here, so order_type is always written; new instances
    ''' start at GTC.
    ''' </summary>
    <DataMember(Name:="order_type")> <JsonConverter(GetType(StringEnumConverter))> Private _OrderType As BridgeTraderOrderType = BridgeTraderOrderType.GTC

    ''' <summary>
    ''' JsonRequired makes Newtonsoft deserialization fail when person_number is absent.
    ''' </summary>
    <DataMember(Name:="person_number")> <JsonRequired()> Private _PersonNumber As String = ""
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)> Private _RequestedPrice As Double?

    <DataMember(Name:="symbol")> <JsonRequired()> Private _Symbol As String = ""
    <DataMember(Name:="contract_size_override", EmitDefaultValue:=False)> Private _ContractSizeOverride As Double?
    ''' <summary>
    ''' With EmitDefaultValue:=False the DataContract serializer omits this whenever it holds the
    ''' enum's zero value, which need not be Day.
    ''' </summary>
    <DataMember(Name:="time_in_force", EmitDefaultValue:=False)> <JsonConverter(GetType(StringEnumConverter))> Private _TimeInForce As BridgeTraderTimeInForce = BridgeTraderTimeInForce.Day

    ''' <summary>
    ''' List order defines leg IDs: the leg at index 0 has ID 1.
    ''' </summary>
    <DataMember(Name:="legs")> Private _Legs As List(Of COrderOptionLeg)

    <DataMember(Name:="strategy")> <JsonConverter(GetType(StringEnumConverter))> Private _OptionStrategy As OptionStrategies
    ''' <summary>
    ''' Under DataContract, a zero amount or rate is omitted from the output.
    ''' </summary>
    <DataMember(Name:="hedge_amount", EmitDefaultValue:=False)> Private _HedgeAmount As Integer
    <DataMember(Name:="hedge_rate", EmitDefaultValue:=False)> Private _HedgeRate As Double
    ''' <summary>
    ''' Nothing means no hedge side is set, and the field is then omitted.
    ''' </summary>
    <DataMember(Name:="hedge_buyind", EmitDefaultValue:=False)> <JsonConverter(GetType(StringEnumConverter))> Private _HedgeBuyInd As BridgeTraderBuyIndicator?
    <DataMember(Name:="hedge_result", EmitDefaultValue:=False)> Private _HedgeResult As COrderResult

    ''' <summary>
    ''' This field has no DataMember, so it is never serialized and must be recreated after
    ''' deserialization; it guards every access to _Legs.
    ''' </summary>
    Private _lock As Object

    Public Sub New()
        _HedgeBuyInd = Nothing
        Me._Legs = New List(Of COrderOptionLeg)()
        _lock = New Object()
    End Sub

    ''' <summary>
    ''' DataContractSerializer builds instances without running the constructor or field
    ''' initializers, so the list and lock are created here before members are read.
    ''' </summary>
    <System.Runtime.Serialization.OnDeserializing()>
    Private Sub OnDeserializing(Ctx As System.Runtime.Serialization.StreamingContext)
        _Legs = New List(Of COrderOptionLeg)
        _lock = New Object()
    End Sub

    <System.Runtime.Serialization.OnDeserialized()>
    Private Sub OnDeserialized(Ctx As System.Runtime.Serialization.StreamingContext)
        ' Renumbers legs after loading, so IDs follow list order whatever IDs were stored.
        _UpdateLegs()
    End Sub

    ''' <summary>
    ''' Only code in this assembly can set the hedge result, and the value must be a COrderResult at
    ''' runtime because the field has that type.
    ''' </summary>
    Friend Sub SetHedgeResult(ByRef NewStatus As IOrderResult)
        _HedgeResult = NewStatus
    End Sub

    Private Sub AddLeg(Leg As IOrderOptionLeg) Implements IOrderOpenOptionMultileg.AddLeg
        SyncLock _lock
            ' The ID is taken before the add, so with two legs present the new leg gets 3. The
            ' cast requires the leg to be a COrderOptionLeg.
            CType(Leg, COrderOptionLeg).SetLegID = _Legs.Count + 1
            _Legs.Add(Leg)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a blank leg through the same numbering path.
    ''' </summary>
    Private Sub AddLeg() Implements IOrderOpenOptionMultileg.AddLeg
        AddLeg(New COrderOptionLeg())
    End Sub

    ''' <summary>
    ''' LegIx is the zero-based list index, not the leg ID. An index outside the list throws from
    ''' List, and Nothing is returned only when the stored leg itself is Nothing.
    ''' </summary>
    Public Function CreateOptionOrderFromLeg(LegIx As Integer) As IOrder
        Dim Leg As IOrderOptionLeg
        Dim Order As IOrderOpenOption = Nothing

        SyncLock _lock
            Leg = _Legs(LegIx)

            If Leg IsNot Nothing Then
                Order = New COrderOpenOption()
                ' The order-level fields are copied first; ClerkOverride, ContractSizeOverride,
                ' the order-level RequestedPrice and the hedge fields are not carried over.
                Order.PersonNumber = Me.PersonNumber

                Order.Symbol = Me.Symbol
                Order.CommissionOverride = Me.CommissionOverride

                Order.OrderType = Me.OrderType
                Order.TimeInForce = Me.TimeInForce

                ' The option type, side, quantity, price, strike and expiry all come from the
                ' chosen leg.
                Order.OptionType = Leg.OptionType
                Order.BuyIndicator = Leg.BuyIndicator


                Order.Quantity = Leg.Quantity
                Order.RequestedPrice = Leg.RequestedPrice
                Order.Strike = Leg.Strike
                Order.ExpireDate = Leg.ExpireDate
            End If
        End SyncLock
        Return Order
    End Function

    Private Property ClerkOverride As String Implements IOrderOpenOptionMultileg.ClerkOverride
        Get
            Return _ClerkOverride
        End Get
        Set(value As String)
            _ClerkOverride = value
        End Set
    End Property

    Private Property CommissionOverride As Double? Implements IOrderOpenOptionMultileg.CommissionOverride
        Get
            Return _CommissionOverride
        End Get
        Set(value As Double?)
            _CommissionOverride = value
        End Set
    End Property

    Private Property ContractSizeOverride As Double? Implements IOrderOpenOptionMultileg.ContractSizeOverride
        Get
            Return _ContractSizeOverride
        End Get
        Set(value As Double?)
            _ContractSizeOverride = value
        End Set
    End Property

    Private ReadOnly Property Count As Integer Implements IOrderOpenOptionMultileg.Count
        Get
            SyncLock _lock
                Return _Legs.Count
            End SyncLock
        End Get
    End Property

    Private Property HedgeType As HedgeType Implements IOrderOpenOptionMultileg.HedgeType
        Get
            Return _HedgeType
        End Get
        Set(value As HedgeType)
            _HedgeType = value
        End Set
    End Property

    ''' <summary>
    ''' Zero-based index. The lock covers only the lookup, so the returned leg is used outside it.
    ''' </summary>
    Default Public ReadOnly Property Item(Index As Integer) As IOrderOptionLeg Implements IOrderOpenOptionMultileg.Item
        Get
            SyncLock _lock
                Return Me._Legs(Index)
            End SyncLock
        End Get
    End Property

    Private Property OrderType As BridgeTraderOrderType Implements IOrderOpenOptionMultileg.OrderType
        Get
            Return _OrderType
        End Get
        Set(value As BridgeTraderOrderType)
            _OrderType = value
        End Set
    End Property

    Private Property PersonNumber As String Implements IOrderOpenOptionMultileg.PersonNumber
        Get
            Return Me._PersonNumber
        End Get
        Set(value As String)
            _PersonNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Reassigns IDs 1..n in list order. For example, removing index 1 from legs 1, 2, 3 leaves IDs
    ''' 1 and 2. SyncLock is re-entrant, so RemoveLeg can call this while it already holds the lock.
    ''' </summary>
    Private Sub _UpdateLegs()
        Dim i As Integer = 1
        SyncLock _lock
            For Each t As COrderOptionLeg In _Legs
                t.SetLegID = i
                i = i + 1
            Next
        End SyncLock
    End Sub

    Private Sub RemoveLeg(Index As Integer) Implements IOrderOpenOptionMultileg.RemoveLeg
        SyncLock _lock
            _Legs.RemoveAt(Index)
            _UpdateLegs()
        End SyncLock
    End Sub

    Private Property RequestedPrice As Double? Implements IOrderOpenOptionMultileg.RequestedPrice
        Get
            Return _RequestedPrice
        End Get
        Set(value As Double?)
            _RequestedPrice = value
        End Set
    End Property

    Private Property Strategy As OptionStrategies Implements IOrderOpenOptionMultileg.Strategy
        Get
            Return Me._OptionStrategy
        End Get
        Set(value As OptionStrategies)
            _OptionStrategy = value
        End Set
    End Property

    Private Property Symbol As String Implements IOrderOpenOptionMultileg.Symbol
        Get
            Return Me._Symbol
        End Get
        Set(value As String)
            _Symbol = value
        End Set
    End Property

    Private Property TimeInForce As BridgeTraderTimeInForce Implements IOrderOpenOptionMultileg.TimeInForce
        Get

            Return _TimeInForce
        End Get

        Set(value As BridgeTraderTimeInForce)
            _TimeInForce = value
        End Set
    End Property

    ''' <summary>
    ''' The enumerator is returned without taking the lock, and adding or removing legs while it is
    ''' in use makes it throw InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _Legs.GetEnumerator()
    End Function


    ''' <summary>
    ''' Stops at the first leg whose ExecutionResult is Nothing. With zero legs the result is False.
    ''' Count and Me(ix) re-enter the same lock.
    ''' </summary>
    Friend Function HasUnknownResults() As Boolean
        Dim ix As Integer
        Dim pom As Boolean = False

        SyncLock _lock
            For ix = 0 To Count - 1 Step 1
                If (Me(ix).ExecutionResult Is Nothing) Then
                    pom = True
                    Exit For
                End If
            Next
        End SyncLock
        Return pom

    End Function


#Region "IOrderOpenOptionMultileg"
    ''' <summary>
    ''' HedgeAmount, HedgeRate and HedgeBuyIndicator are plain public properties with no Implements
    ''' clause, unlike HedgeResult.
    ''' </summary>
    Public Property HedgeAmount As Integer
        Get
            Return _HedgeAmount
        End Get
        Set(value As Integer)
            _HedgeAmount = value
        End Set
    End Property

    Public Property HedgeRate As Double
        Get
            Return _HedgeRate
        End Get
        Set(value As Double)
            _HedgeRate = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; it changes only through SetHedgeResult.
    ''' </summary>
    Public ReadOnly Property HedgeResult As IOrderResult Implements IOrderOpenOptionMultileg.HedgeResult
        Get
            Return Me._HedgeResult
        End Get
    End Property

    Public Property HedgeBuyIndicator As BridgeTraderBuyIndicator?
        Get
            Return _HedgeBuyInd
        End Get
        Set(value As BridgeTraderBuyIndicator?)
            _HedgeBuyInd = value
        End Set
    End Property


#End Region


End Class
