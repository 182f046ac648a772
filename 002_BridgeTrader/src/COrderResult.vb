' Holds the outcome of one trading request and exposes it through the IOrderResult interface.
' LoadItems reads a reply XML node, optionally stepping from the root down to its body node, and
' hands each child's element name and text to PopulateProperty, which converts the text and stores
' it in the matching private field. The same fields carry DataMember attributes, so the object can
' also be written and read by DataContract serializers and, under opt-in member serialization, by
' Json.NET using the snake_case names. Most interface members are read-only views of these fields,
' with numeric identifiers returned as strings.
Imports System.Runtime.Serialization
Imports Newtonsoft.Json

<DataContract(), JsonObject(MemberSerialization.OptIn)> _
Public Class COrderResult
    Implements BridgeTraderInterfaces.IOrderResult

    ''' <summary>
    ''' Stays Nothing unless SetExceptionMessage is called; with EmitDefaultValue False it is left
    ''' out of serialized output while unset.
    ''' </summary>
    <DataMember(Name:="exception", EmitDefaultValue:=False)> _
    Private mvarExceptionMessage As String

    ''' <summary>
    ''' Raw status code from the reply; the Success property is True only when this equals 1.
    ''' </summary>
    <DataMember(Name:="activity_success")> _
       Private mvarSuccessCode As Integer

    <DataMember(Name:="activity_success_text")> _
       Private mvarActivitySuccessText As String

    <DataMember(Name:="transaction_number", EmitDefaultValue:=False)> _
    Private mvarTransactionNumber As Integer

    ''' <summary>
    ''' Nullable so that an absent price can be kept apart from a price of zero inside the object,
    ''' although readers through IOrderResult get 0 in both cases.
    ''' </summary>
    <DataMember(Name:="settled_price", EmitDefaultValue:=False)> _
    Private mvarSettledPrice As Nullable(Of Double)

    ''' <summary>
    ''' The StringEnumConverter makes Json.NET write this as the enum member name instead of its
    ''' number.
    ''' </summary>
    <DataMember(Name:="processedind")> _
    <JsonConverter(GetType(Converters.StringEnumConverter))> _
    Private mvarProcessIndicator As BridgeTraderInterfaces.BridgeTraderProcessIndicator

    <DataMember(Name:="valid_strike", EmitDefaultValue:=False)> _
    Private mvarValidStrikeCode As Integer

    <DataMember(Name:="requested_min", EmitDefaultValue:=False)> _
    Private mvarRequestedMinimumValue As Double

    <DataMember(Name:="requested_max", EmitDefaultValue:=False)> _
    Private mvarRequestedMaximumValue As Double

    <DataMember(Name:="group_transaction_number", EmitDefaultValue:=False)> _
    Private mvarGroupTransactionNumber As Integer

    <DataMember(Name:="decimal_places", EmitDefaultValue:=False)> _
    Private mvarDecimalPlaces As Integer

    <DataMember(Name:="open_group_order_number", EmitDefaultValue:=False)> _
    Private mvarGroupOpenTransactionNumber As Integer

    <DataMember(Name:="person_number", EmitDefaultValue:=False)> _
    Private mvarPersonNumber As Integer

    <DataMember(Name:="currency_symbol", EmitDefaultValue:=False)> _
    Private mvarCurrency As String

    <DataMember(Name:="open_order_number", EmitDefaultValue:=False)> _
    Private mvarOpenOrderNumber As Integer

    <DataMember(Name:="client_order_id", EmitDefaultValue:=False)> _
    Private mvarClientOrderID As String

    ''' <summary>
    ''' Holds Nothing when the reply says MULTILEG_NONE, so that marker is never passed on to
    ''' callers or serialized.
    ''' </summary>
    <DataMember(Name:="multileg_id", EmitDefaultValue:=False)> _
    Private mvarMultilegID As String

    <DataMember(Name:="buyind", EmitDefaultValue:=False)> _
    <JsonConverter(GetType(Converters.StringEnumConverter))> _
    Private mvarBuyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator

    <DataMember(Name:="lp_name", EmitDefaultValue:=False)> _
    Private mvarLiquidityProvider As String

    <DataMember(Name:="pb_name", EmitDefaultValue:=False)> _
    Private mvarPrimeBroker As String

    ''' <summary>
    ''' Sets the defaults for an object built in code: no exception message and a Buy indicator
    ''' until the reply says otherwise.
    ''' </summary>
    Public Sub New()
        mvarExceptionMessage = Nothing
        mvarBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy
        InitializeFields()
    End Sub

    Private Sub InitializeFields()
        mvarExceptionMessage = Nothing
    End Sub

    ''' <summary>
    ''' DataContractSerializer creates instances without running New, so this resets the exception
    ''' message before member values are read in; the Buy default from New is not reapplied on that
    ''' path.
    ''' </summary>
    <System.Runtime.Serialization.OnDeserializing()> _
    Private Sub OnDeserializing(ByVal ctx As StreamingContext)
        InitializeFields()
    End Sub

    Private ReadOnly Property IOrderResult_ClientOrderID As String Implements BridgeTraderInterfaces.IOrderResult.ClientOrderID
        Get
            Return Me.mvarClientOrderID
        End Get
    End Property

    ''' <summary>
    ''' Accepts either the root element of a reply or the body element itself, then copies every
    ''' child element into the fields.
    ''' </summary>
    Friend Sub LoadItems(ByVal objNode As System.Xml.XmlNode)

        Dim objXML As System.Xml.XmlNode = objNode
        Dim strXMLTraces As String = "COrderResult.LoadItems: "

        If objNode Is Nothing Then
            Throw New Exception(strXMLTraces & "XML node is nothing.")
        ElseIf objNode.Name = constXMLRoot Then
            objXML = objNode.SelectSingleNode(constXMLBodyNode)
        End If

        ' From here on, error text is built from the received node's markup, so the error for a
        ' missing body carries that markup instead of the method prefix.
        strXMLTraces = objNode.OuterXml

        If objXML Is Nothing Then
            Throw New Exception(strXMLTraces & "XML node is nothing.")
        End If

        ' Child elements are applied in document order, so a repeated element name leaves its last
        ' value in place.
        For Each objChild As Xml.XmlNode In objXML
            PopulateProperty(objChild.Name, objChild.InnerText)
        Next

    End Sub

    ''' <summary>
    ''' Maps one reply element to its field by exact, case-sensitive name; names with no Case are
    ''' ignored without error.
    ''' </summary>
    Friend Sub PopulateProperty(ByVal PropertyName As String, ByVal value As String)
        Select Case PropertyName
            Case "activity_success"
                ' The ParseLong result is stored in an Integer field, so the value has to fit in
                ' Integer range.
                mvarSuccessCode = ParseLong(value)
            Case "activity_success_text"
                mvarActivitySuccessText = value
            Case "processedind"
                ' Relies on Visual Basic's implicit conversion of the text to the enum type rather
                ' than on a parse helper.
                mvarProcessIndicator = value
            Case "transaction_number"
                mvarTransactionNumber = ParseLong(value)
            Case "settled_price"
                ' Only a Nothing value clears the price; any other text, including an empty
                ' string, goes through ParseDouble with a fallback of 0.
                If value IsNot Nothing Then
                    mvarSettledPrice = ParseDouble(value, 0)
                Else
                    mvarSettledPrice = Nothing
                End If
            Case "valid_strike"
                mvarValidStrikeCode = ParseLong(value)
            Case "requested_min"
                mvarRequestedMinimumValue = ParseDouble(value, 0)
            Case "requested_max"
                mvarRequestedMaximumValue = ParseDouble(value, 0)
            Case "group_transaction_number"
                mvarGroupTransactionNumber = ParseLong(value)
            Case "decimal_places"
                mvarDecimalPlaces = ParseLong(value)
            Case "open_group_order_number"
                mvarGroupOpenTransactionNumber = ParseLong(value)
            Case "person_number"
                mvarPersonNumber = ParseLong(value)
            Case "currency_symbol"
                mvarCurrency = value
            Case "open_order_number"
                mvarOpenOrderNumber = ParseLong(value)
            Case "client_order_id"
                mvarClientOrderID = value
            Case "multileg_id"
                ' For example, "MULTILEG_NONE" yields Nothing, while "ML7" is stored as given.
                If value <> "MULTILEG_NONE" Then
                    mvarMultilegID = value
                Else
                    mvarMultilegID = Nothing
                End If
            Case "buyind"
                ' The buy indicator arrives as a number and is converted to the enum after
                ' ParseLong.
                mvarBuyIndicator = ParseLong(value)
            Case "lp_name"
                ' Null or empty names are skipped, so any value already held is kept rather than
                ' cleared.
                If Not String.IsNullOrEmpty(value) Then
                    mvarLiquidityProvider = value
                End If
            Case "pb_name"
                If Not String.IsNullOrEmpty(value) Then
                    mvarPrimeBroker = value
                End If
        End Select

    End Sub

    Private ReadOnly Property IOrderResult_DecimalPlaces As Integer Implements BridgeTraderInterfaces.IOrderResult.DecimalPlaces
        Get
            Return Me.mvarDecimalPlaces
        End Get
    End Property

    ''' <summary>
    ''' CStr on the Integer field means an identifier missing from the reply reads as "0", not
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property IOrderResult_GroupOpenTransactionNumber As String Implements BridgeTraderInterfaces.IOrderResult.GroupOpenTransactionNumber
        Get
            Return CStr(Me.mvarGroupOpenTransactionNumber)
        End Get
    End Property

    Private ReadOnly Property IOrderResult_GroupTransactionNumber As String Implements BridgeTraderInterfaces.IOrderResult.GroupTransactionNumber
        Get
            Return CStr(Me.mvarGroupTransactionNumber)
        End Get
    End Property

    Private ReadOnly Property IOrderResult_ProcessIndicator As BridgeTraderInterfaces.BridgeTraderProcessIndicator Implements BridgeTraderInterfaces.IOrderResult.ProcessIndicator
        Get
            Return Me.mvarProcessIndicator
        End Get
    End Property

    Private ReadOnly Property IOrderResult_RequestedMaximumValue As Double Implements BridgeTraderInterfaces.IOrderResult.RequestedMaximumValue
        Get
            Return Me.mvarRequestedMaximumValue
        End Get
    End Property

    Private ReadOnly Property IOrderResult_RequestedMinimumValue As Double Implements BridgeTraderInterfaces.IOrderResult.RequestedMinimumValue
        Get
            Return Me.mvarRequestedMinimumValue
        End Get
    End Property

    ''' <summary>
    ''' A missing price reads as 0 here, the same as a price of zero.
    ''' </summary>
    Private ReadOnly Property IOrderResult_SettledPrice As Double Implements BridgeTraderInterfaces.IOrderResult.SettledPrice
        Get
            Return Me.mvarSettledPrice.GetValueOrDefault(0)
        End Get
    End Property

    Private ReadOnly Property IOrderResult_Success As Boolean Implements BridgeTraderInterfaces.IOrderResult.Success
        Get
            ' For example, codes 0 and 2 both read as False, and only 1 reads as True.
            If Me.mvarSuccessCode = 1 Then Return True Else Return False
        End Get
    End Property

    Private ReadOnly Property IOrderResult_SuccessCode As Integer Implements BridgeTraderInterfaces.IOrderResult.SuccessCode
        Get
            Return Me.mvarSuccessCode
        End Get
    End Property

    Private ReadOnly Property IOrderResult_TransactionNumber As String Implements BridgeTraderInterfaces.IOrderResult.TransactionNumber
        Get
            Return CStr(Me.mvarTransactionNumber)
        End Get
    End Property

    Private ReadOnly Property IOrderResult_ValidStrikeCode As Integer Implements BridgeTraderInterfaces.IOrderResult.ValidStrikeCode
        Get
            Return Me.mvarValidStrikeCode
        End Get
    End Property

    Private ReadOnly Property IOrderResult_Currency As String Implements BridgeTraderInterfaces.IOrderResult.Currency
        Get
            Return Me.mvarCurrency
        End Get
    End Property

    Private ReadOnly Property IOrderResult_PersonNumber As String Implements BridgeTraderInterfaces.IOrderResult.PersonNumber
        Get
            Return CStr(Me.mvarPersonNumber)
        End Get
    End Property

    Private ReadOnly Property IOrderResult_OpenOrderNumber As String Implements BridgeTraderInterfaces.IOrderResult.OpenOrderNumber
        Get
            Return CStr(Me.mvarOpenOrderNumber)
        End Get
    End Property

    ''' <summary>
    ''' Records a failure raised while the trade was being performed; the generic text is filled in
    ''' only when the reply gave no activity text, so a server message is never overwritten.
    ''' </summary>
    Public Sub SetExceptionMessage(ByVal message As String)
        Me.mvarExceptionMessage = message
        If Me.mvarActivitySuccessText Is Nothing Then
            Me.mvarActivitySuccessText = "An exception occured while performing the trading operation."
        End If
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly stamp the client order ID, for example when the reply did not
    ''' include one.
    ''' </summary>
    Friend Sub SetClientOrderID(ByVal orderID As String)
        Me.mvarClientOrderID = orderID
    End Sub

    Public ReadOnly Property BuyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator Implements BridgeTraderInterfaces.IOrderResult.BuyIndicator
        Get
            Return Me.mvarBuyIndicator
        End Get
    End Property

    Public ReadOnly Property MultilegID As String Implements BridgeTraderInterfaces.IOrderResult.MultilegID
        Get
            Return Me.mvarMultilegID
        End Get
    End Property

    Public ReadOnly Property ActivitySuccessText As String Implements BridgeTraderInterfaces.IOrderResult.ActivitySuccessText
        Get
            Return Me.mvarActivitySuccessText
        End Get
    End Property

    Public ReadOnly Property ExceptionMessage As String Implements BridgeTraderInterfaces.IOrderResult.ExceptionMessage
        Get
            Return Me.mvarExceptionMessage
        End Get
    End Property

    Public ReadOnly Property LiquidityProvider As String Implements BridgeTraderInterfaces.IOrderResult.LiquidityProvider
        Get
            Return Me.mvarLiquidityProvider
        End Get
    End Property

    Public ReadOnly Property PrimeBroker As String Implements BridgeTraderInterfaces.IOrderResult.PrimeBroker
        Get
            Return Me.mvarPrimeBroker
        End Get
    End Property

End Class
