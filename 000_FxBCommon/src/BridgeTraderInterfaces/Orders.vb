Namespace BridgeTraderInterfaces

    Public Interface IOrder
        Property ClientOrderID As String
        ReadOnly Property ExecutionResult As IOrderResult
        Property ManualDate As Date?
        ReadOnly Property ExtraData As Dictionary(Of String, String)
    End Interface

    ''' <summary>
    ''' Orders sent together; enumerates its IOrder items.
    ''' </summary>
    Public Interface IOrders
        Inherits IEnumerable
        Sub Add(Order As IOrder)
        Sub AddToUnknownResults(ByRef orderResult As IOrderResult)
        ReadOnly Property ClientOrdersID As Guid
        ReadOnly Property Count As Integer
        Sub DeserializeResults(strResultXML As String, orderException As Exception, forHedge As Boolean)
        Default ReadOnly Property Item(Index As Integer) As IOrder
        ReadOnly Property QuoteAttributes As quoteAttributes
        Sub RemoveAt(index As Integer)
        Sub ResetResults()
        ReadOnly Property UnknownResults As List(Of IOrderResult)
    End Interface

    Public Interface IOrdersClose
        Inherits IOrders
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property OrderType As BridgeTraderOrderType
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface

    Public Interface IOrdersGroupClose
        Inherits IOrdersClose
        Property GroupNumber As String
    End Interface

    Public Interface IOrdersGroupOpen
        Inherits IOrders
        Property GroupNumber As String
    End Interface

    Public Interface IOrdersIndependent
        Inherits IOrders
    End Interface

    Public Interface IOrderOpen
        Inherits IOrder
        Property BuyIndicator As BridgeTraderBuyIndicator
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property ContingentLimit As IOrderContingent
        Property ContingentStop As IOrderContingent
        Property ContractSizeOverride As Double?
        Property OrderType As BridgeTraderOrderType
        Property PersonNumber As String
        Property Quantity As Integer
        Property RequestedPrice As Double?
        Property RequestedPriceTolerance As Double?
        Property Symbol As String
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface

    Public Interface IOrderOpenSpot
        Inherits IOrderOpen
    End Interface

    Public Interface IOrderOpenOption
        Inherits IOrderOpen
        Property Barrier As Double
        Property Delta As Double
        Property ExpireCuttime As String
        Property ExpireDate As Date
        Property HedgeAmount As Integer
        Property HedgeBuyIndicator As BridgeTraderBuyIndicator?
        Property HedgeRate As Double
        ReadOnly Property HedgeResult As IOrderResult
        Property HedgeType As FxBPricesInterfaces.HedgeType
        Property OptionType As BridgeTraderOptionType
        Property Strategy As OptionStrategies
        Property Strike As Double
        Property Volatility As Double
    End Interface

    ''' <summary>
    ''' An option order of several legs; its default member is the leg at an index.
    ''' </summary>
    Public Interface IOrderOpenOptionMultileg
        Inherits IOrder
        Sub AddLeg()
        Sub AddLeg(Leg As IOrderOptionLeg)
        Sub RemoveLeg(Index As Integer)
        Default ReadOnly Property Item(Index As Integer) As IOrderOptionLeg
        ReadOnly Property Count As Integer
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property ContractSizeOverride As Double?
        Property HedgeType As FxBPricesInterfaces.HedgeType
        ReadOnly Property HedgeResult As IOrderResult
        Property OrderType As BridgeTraderOrderType
        Property PersonNumber As String
        Property RequestedPrice As Double?
        Property Strategy As OptionStrategies
        Property Symbol As String
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface

    Public Interface IOrderOptionLeg
        Property BuyIndicator As BridgeTraderBuyIndicator
        Property Delta As Double
        ReadOnly Property ExecutionResult As IOrderResult
        Property ExpireCuttime As String
        Property ExpireDate As Date
        ReadOnly Property LegID As Integer
        Property OptionType As BridgeTraderOptionType
        Property Quantity As Integer
        Property RequestedPrice As Double?
        Property Strike As Double
        Property Volatility As Double
    End Interface

    Public Interface IOrderClose
        Inherits IOrder
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property OpenTransactionNumber As String
        Property OrderType As BridgeTraderOrderType
        Property Quantity As Integer?
        Property RequestedPrice As Double?
        Property RequestedPriceTolerance As Double?
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface

    Public Interface IOrderCancel
        Inherits IOrder
        Property OpenTransactionNumber As String
    End Interface

    ''' <summary>
    ''' The stop or limit that comes with an open order.
    ''' </summary>
    Public Interface IOrderContingent
        Property RequestedPrice As Double?
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface

    ''' <summary>
    ''' The server's answer to one order.
    ''' </summary>
    Public Interface IOrderResult
        ReadOnly Property ActivitySuccessText As String
        ReadOnly Property BuyIndicator As BridgeTraderBuyIndicator
        ReadOnly Property ClientOrderID As String
        ReadOnly Property Currency As String
        ReadOnly Property DecimalPlaces As Integer
        ReadOnly Property ExceptionMessage As String
        ReadOnly Property GroupOpenTransactionNumber As String
        ReadOnly Property GroupTransactionNumber As String
        ReadOnly Property LiquidityProvider As String
        ReadOnly Property MultilegID As String
        ReadOnly Property OpenOrderNumber As String
        ReadOnly Property PersonNumber As String
        ReadOnly Property PrimeBroker As String
        ReadOnly Property ProcessIndicator As BridgeTraderProcessIndicator
        ReadOnly Property RequestedMaximumValue As Double
        ReadOnly Property RequestedMinimumValue As Double
        ReadOnly Property SettledPrice As Double
        ReadOnly Property Success As Boolean
        ReadOnly Property SuccessCode As Integer
        ReadOnly Property TransactionNumber As String
        ReadOnly Property ValidStrikeCode As Integer
    End Interface

End Namespace
