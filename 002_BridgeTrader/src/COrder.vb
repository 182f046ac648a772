' Base order type that holds the fields shared by every order kind and writes them as a data
' contract with snake_case member names. Json.NET opt-in attributes mirror that contract.
' Subclasses add their own members. Before output, ClearParams sets empty extras and unused
' contingent legs to Nothing, so EmitDefaultValue:=False leaves them out.
Imports Newtonsoft.Json
Imports BridgeTraderInterfaces
Imports System.Runtime.Serialization

<JsonObject(MemberSerialization:=MemberSerialization.OptIn), DataContract()> _
Public Class COrder : Implements IOrder
    <DataMember(Name:="results", EmitDefaultValue:=False)> _
    Private _executionResult As COrderResult
    <DataMember(Name:="client_order_id", EmitDefaultValue:=False)> _
    Private _clientOrderID As String
    <DataMember(Name:="extradata", EmitDefaultValue:=False)> _
    Private _extraData As Dictionary(Of String, String) = Nothing
    <DataMember(Name:="manual_date", EmitDefaultValue:=False)> _
    Private _manualDate As Date?
    ''' <summary>
    ''' This is not a data member, and the serializer does not run constructors, so the
    ''' OnDeserializing hook has to recreate the lock before ClientOrderID can be used.
    ''' </summary>
    Private _lock As Object

    Public Sub New()
        InitLock()
    End Sub
    Private Sub InitLock()
        _lock = New Object
    End Sub
    <OnDeserializing()> _
    Private Sub OnDeserializingMethod(ByVal context As StreamingContext)
        InitLock()
    End Sub

    ''' <summary>
    ''' Implemented privately, so it can be reached only through the IOrder interface. The other
    ''' private properties in these classes follow the same pattern.
    ''' </summary>
    Private ReadOnly Property ExecutionResult() As BridgeTraderInterfaces.IOrderResult Implements BridgeTraderInterfaces.IOrder.ExecutionResult
        Get
            Return _executionResult
        End Get
    End Property
    Private Property ClientOrderID() As String Implements BridgeTraderInterfaces.IOrder.ClientOrderID
        Get
            SyncLock _lock
                Return _clientOrderID
            End SyncLock
        End Get
        Set(ByVal Value As String)
            SyncLock _lock
                _clientOrderID = Value
            End SyncLock
        End Set
    End Property
    Friend Sub SetExecutionResult(ByRef aExecutionResult As BridgeTraderInterfaces.IOrderResult)
        ' The cast throws unless the result passed in is a COrderResult or a type derived from it.
        _executionResult = CType(aExecutionResult, COrderResult)
    End Sub
    Friend Sub RemoveExecutionResult()
        _executionResult = Nothing
    End Sub
    ''' <summary>
    ''' The ExtraData getter creates a dictionary on first read, so an empty one is set back to
    ''' Nothing to keep it out of the output.
    ''' </summary>
    Friend Sub ClearParams()
        If _extraData IsNot Nothing Then
            If _extraData.Count = 0 Then
                _extraData = Nothing
            End If
        End If

        If TypeOf (Me) Is IOrderOpen Then
            Dim xord = DirectCast(Me, IOrderOpen)

            ' A leg whose time in force is undefined counts as unused and is dropped. This reads
            ' TimeInForce from both legs, so both must be non-Nothing when ClearParams runs.
            If xord.ContingentLimit.TimeInForce = BridgeTraderTimeInForce.undefined Then
                xord.ContingentLimit = Nothing
            End If

            If xord.ContingentStop.TimeInForce = BridgeTraderTimeInForce.undefined Then
                xord.ContingentStop = Nothing
            End If
        End If
    End Sub
    Friend Function SerializeMe(ByVal aSilent As Boolean) As String
        ClearParams()
        ' Serializes against the COrder contract with the known order types, so subclass instances
        ' are written through the base type.
        Return modBridgeTraderHelper.SerializeDataContract(Me, GetType(COrder), modBridgeTraderHelper.GetOrderKnownTypes(), False)
    End Function
    ''' <summary>
    ''' Builds and returns a new instance from the text; Me is left unchanged.
    ''' </summary>
    Friend Function DeserializeMe(ByVal aConfiguration As String) As Object
        Return CType(modBridgeTraderHelper.DeserializeDataContract(aConfiguration, GetType(COrder), modBridgeTraderHelper.GetOrderKnownTypes()), COrder)
    End Function
    Public ReadOnly Property ExtraData() As Dictionary(Of String, String) Implements IOrder.ExtraData
        Get
            ' Created on first read, so ExtraData never returns Nothing.
            If _extraData Is Nothing Then
                _extraData = New Dictionary(Of String, String)
            End If
            Return _extraData
        End Get
    End Property
    Public Property ManualDate() As Date? Implements IOrder.ManualDate
        Get
            Return _manualDate
        End Get
        Set(ByVal Value As Date?)
            _manualDate = Value
        End Set
    End Property
End Class
