Imports System.Xml.Serialization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

''' <summary>
''' A position or order of an account, one row of the server's positions reply (read with
''' XmlSerializer; the public fields are the row's elements), with the amounts computed from it:
''' a price change or premium turned into cash in the base currency, from the trader's side.
''' </summary>
<Serializable()>
Public Class CBTPosition
    Implements IBTPosition

#Region "Row"
    Public account_number As String
    Public product As String
    Public base_currency As String
    Public order_number As Long
    Public group_order_number As Long
    Public position_number As Long
    Public client_order_id As String
    ''' <summary>A SpotTrade or OptionTrade, as its number.</summary>
    Public txn_type As Integer
    Public book As Integer
    ''' <summary>"B" for a buy, "S" for a sell.</summary>
    Public buy_sell As String
    ''' <summary>"O" for an opening order, "C" for one that closes a position.</summary>
    Public open_close As String
    ''' <summary>"P" pending, "F" filled, "C" cancelled.</summary>
    Public status As String
    ''' <summary>A BridgeTraderOptionType, as its number; 0 for no option.</summary>
    Public option_type As Integer
    Public is_forward As Boolean
    Public qty As Long
    Public stop_qty_available As Long
    Public limit_qty_available As Long
    Public contract_size As Double = 1
    Public fill_price As Double
    Public open_filled As Double
    Public strike_price As Double
    Public barrier_level As Double
    Public option_strategy As OptionStrategies
    Public requested_price As Double?
    Public open_exchange_rate As Double = 1
    Public close_exchange_rate As Double = 1
    Public cost As Double
    Public fees_amount As Double
    Public pnl_amount As Double
    Public cash_rounding_length As Integer = 2
    Public order_date As Date
    Public underlying_spot_price As Double
    Public orderTypeStr As String
    Public expireDateStr As String
    Public alt_expireDateStr As String
    Public product_margin As String
    ' The account's balances: on its first row only.
    Public TotalInitialMargin As Double
    Public CreditLine As Double
    Public EndBalance As Double
    Public multiplierStr As String
    Public isDemoInt As Integer
#End Region

#Region "Set by the program"
    ''' <summary>A new order tried on the account (margin before sending), not a row.</summary>
    <XmlIgnore()> Public NewOrder As Boolean
    <XmlIgnore()> Public BTL As IBridgeTrader
    ''' <summary>For a closing order: the open position it closes.</summary>
    <XmlIgnore()> Public PositionBeingClosed As IBTOpenPosition
    ''' <summary>For a new order: the order.</summary>
    <XmlIgnore()> Public ReferenceOrder As IOrder
    <NonSerialized()> Protected m_option As IOptionQuote
    <NonSerialized()> Protected m_cp As ICompanyPrices
    Protected m_dblRolloverContribution As Double
#End Region

    Public ReadOnly Property Strategy As OptionStrategies
        Get
            Return option_strategy
        End Get
    End Property

    Public ReadOnly Property Barrier As Double
        Get
            Return barrier_level
        End Get
    End Property

    Public ReadOnly Property Multiplier As Double
        Get
            Return ParseDouble(multiplierStr, 1)
        End Get
    End Property

    Public ReadOnly Property isDemo As Boolean
        Get
            Return isDemoInt <> 0
        End Get
    End Property

    Public ReadOnly Property isForward As Boolean
        Get
            Return is_forward
        End Get
    End Property

    ''' <summary>A trade that was executed, so it has a price to value it at.</summary>
    Public ReadOnly Property isTransaction As Boolean
        Get
            Return isFilled
        End Get
    End Property

    Public ReadOnly Property isPending As Boolean
        Get
            Return status = "P"
        End Get
    End Property

    ''' <summary>The cost (commission and, for options, the premium) as a signed amount, unrounded.</summary>
    Public ReadOnly Property CostRaw As Double
        Get
            Return cost
        End Get
    End Property

    ''' <summary>+1 for the side that gains when the price rises: a buy, or a closing sell.</summary>
    Private ReadOnly Property Sign As Integer
        Get
            Return If(isBuy Xor isClose, 1, -1)
        End Get
    End Property

    ''' <summary>The price change from fill to offset, seen from the trader's side.</summary>
    Public Function PriceChange(ByVal fill As Double, ByVal offset As Double) As Double
        Return Sign * (offset - fill)
    End Function

    ''' <summary>A price change per unit as cash in the base currency: change * quantity * contract size * rate.</summary>
    Public Overloads ReadOnly Property Change(ByVal priceChange As Double, ByVal rate As Double, ByVal qty As Long) As Double
        Get
            Return priceChange * qty * ContractSize * rate
        End Get
    End Property

    ''' <summary>The cash that trading qty at price moves: paid (negative) when buying, received when selling.</summary>
    Public Function CashPnL(ByVal price As Double, ByVal rate As Double, ByVal qty As Long) As Double
        Return -Sign * price * qty * ContractSize * rate
    End Function

    ''' <summary>How far the price moves from base to price.</summary>
    Public Function GetPriceMove(ByVal basePrice As Double, ByVal price As Double) As Double
        Return price - basePrice
    End Function

    ''' <summary>What a price move makes or loses on qty of this position, in the base currency.</summary>
    Default Public ReadOnly Property Item(ByVal priceMove As Double, ByVal rate As Double, ByVal qty As Long) As Double
        Get
            Return Change(PriceChange(0, priceMove), rate, qty)
        End Get
    End Property

    ''' <summary>The row's profit or loss; an open position values it at the current price.</summary>
    Protected Overridable ReadOnly Property PnL As Double
        Get
            Return pnl_amount
        End Get
    End Property

#Region "IBTPosition"
    Public ReadOnly Property AccountNumber As String Implements IBTPosition.AccountNumber
        Get
            Return account_number
        End Get
    End Property

    Private ReadOnly Property IBTPosition_Product As String Implements IBTPosition.Product
        Get
            Return product
        End Get
    End Property

    Public ReadOnly Property BaseCurrency As String Implements IBTPosition.BaseCurrency
        Get
            Return base_currency
        End Get
    End Property

    Public Property OrderNumber As Long Implements IBTPosition.OrderNumber
        Get
            Return order_number
        End Get
        Set(value As Long)
            order_number = value
        End Set
    End Property

    Private ReadOnly Property GroupOrderNumber As Long Implements IBTPosition.GroupOrderNumber
        Get
            Return group_order_number
        End Get
    End Property

    Public Property Quantity As Long Implements IBTPosition.Quantity
        Get
            Return qty
        End Get
        Set(value As Long)
            qty = value
        End Set
    End Property

    Private Property StopQuantityAvailable As Long Implements IBTPosition.StopQuantityAvailable
        Get
            Return stop_qty_available
        End Get
        Set(value As Long)
            stop_qty_available = value
        End Set
    End Property

    Private Property LimitQuantityAvailable As Long Implements IBTPosition.LimitQuantityAvailable
        Get
            Return limit_qty_available
        End Get
        Set(value As Long)
            limit_qty_available = value
        End Set
    End Property

    Public ReadOnly Property ContractSize As Double Implements IBTPosition.ContractSize
        Get
            Return contract_size
        End Get
    End Property

    Public ReadOnly Property Filled As Double Implements IBTPosition.Filled
        Get
            Return fill_price
        End Get
    End Property

    Public ReadOnly Property Strike As Double Implements IBTPosition.Strike
        Get
            Return strike_price
        End Get
    End Property

    Public ReadOnly Property OpenExchangeRate As Double Implements IBTPosition.OpenExchangeRate
        Get
            Return open_exchange_rate
        End Get
    End Property

    Private ReadOnly Property IBTPosition_Cost As Double Implements IBTPosition.Cost
        Get
            Return modBridgeTraderHelper.Round(cost, CashRoundingLength)
        End Get
    End Property

    Private ReadOnly Property IBTPosition_PnL As Double Implements IBTPosition.PnL
        Get
            Return PnL
        End Get
    End Property

    Private ReadOnly Property RequestedPrice As Double? Implements IBTPosition.RequestedPrice
        Get
            Return requested_price
        End Get
    End Property

    Public ReadOnly Property OrderDate As Date Implements IBTPosition.OrderDate
        Get
            Return order_date
        End Get
    End Property

    ''' <summary>The option's expiry (date and cut time) as the row gives it; none for spot.</summary>
    Public ReadOnly Property ExpirationDate As Date Implements IBTPosition.ExpirationDate
        Get
            If String.IsNullOrEmpty(expireDateStr) Then Return Date.MinValue
            Return ParseDateEnglish(expireDateStr)
        End Get
    End Property

    Private ReadOnly Property ClientOrderID As String Implements IBTPosition.ClientOrderID
        Get
            Return client_order_id
        End Get
    End Property

    Public ReadOnly Property CashRoundingLength As Integer Implements IBTPosition.CashRoundingLength
        Get
            Return cash_rounding_length
        End Get
    End Property

    Private ReadOnly Property CloseExchangeRate As Double Implements IBTPosition.CloseExchangeRate
        Get
            Return close_exchange_rate
        End Get
    End Property

    Private ReadOnly Property Fees As Double Implements IBTPosition.Fees
        Get
            Return fees_amount
        End Get
    End Property

    Private ReadOnly Property OpenFilled As Double Implements IBTPosition.OpenFilled
        Get
            Return open_filled
        End Get
    End Property

    Public ReadOnly Property isCancelled As Boolean Implements IBTPosition.isCancelled
        Get
            Return status = "C"
        End Get
    End Property

    Public ReadOnly Property TransactionType As BridgeTraderTxnTypes Implements IBTPosition.TransactionType
        Get
            Return CType(txn_type, BridgeTraderTxnTypes)
        End Get
    End Property

    Private ReadOnly Property IBTPosition_Book As BridgeTraderBookType Implements IBTPosition.Book
        Get
            Return CType(book, BridgeTraderBookType)
        End Get
    End Property

    Public ReadOnly Property isBuy As Boolean Implements IBTPosition.isBuy
        Get
            Return buy_sell = "B"
        End Get
    End Property

    Public ReadOnly Property isSell As Boolean Implements IBTPosition.isSell
        Get
            Return buy_sell = "S"
        End Get
    End Property

    Public ReadOnly Property isOpen As Boolean Implements IBTPosition.isOpen
        Get
            Return open_close <> "C"
        End Get
    End Property

    Public ReadOnly Property isClose As Boolean Implements IBTPosition.isClose
        Get
            Return open_close = "C"
        End Get
    End Property

    Public ReadOnly Property isSpot As Boolean Implements IBTPosition.isSpot
        Get
            Return TransactionType = BridgeTraderTxnTypes.SpotTrade AndAlso Not is_forward
        End Get
    End Property

    Public ReadOnly Property isOption As Boolean Implements IBTPosition.isOption
        Get
            Return TransactionType = BridgeTraderTxnTypes.OptionTrade
        End Get
    End Property

    Public ReadOnly Property isPut As Boolean Implements IBTPosition.isPut
        Get
            Return option_type = BridgeTraderOptionType.Put
        End Get
    End Property

    Public ReadOnly Property isCall As Boolean Implements IBTPosition.isCall
        Get
            Return option_type = BridgeTraderOptionType.Call
        End Get
    End Property

    Public ReadOnly Property isFilled As Boolean Implements IBTPosition.isFilled
        Get
            Return status = "F"
        End Get
    End Property
#End Region

End Class

''' <summary>The open position's own numbers, from its row.</summary>
Partial Public Class CBTOpenPosition

    Private ReadOnly Property PositionNumber As Long Implements IBTOpenPosition.PositionNumber
        Get
            Return position_number
        End Get
    End Property

    ''' <summary>The order type and time in force its position type (e.g. "LIMITGTC") names.</summary>
    Private ReadOnly Property OrderType As BridgeTraderOrderType Implements IBTOpenPosition.OrderType
        Get
            Dim positionType As BridgeTraderPositionType
            If Not [Enum].TryParse(orderTypeStr, True, positionType) Then Return BridgeTraderOrderType.Unknown
            Return GetOrderType(positionType)
        End Get
    End Property

    Private ReadOnly Property TimeInForce As BridgeTraderTimeInForce Implements IBTOpenPosition.TimeInForce
        Get
            Return GetTimeInForce(If(orderTypeStr, ""))
        End Get
    End Property

    Private ReadOnly Property IBTOpenPosition_isPending As Boolean Implements IBTOpenPosition.isPending
        Get
            Return isPending
        End Get
    End Property

    ''' <summary>The signed amount held: quantity times contract size, negative when sold.</summary>
    Private ReadOnly Property Net As Double Implements IBTOpenPosition.Net
        Get
            Return If(isSell, -1, 1) * Quantity * ContractSize
        End Get
    End Property

End Class
