' Holds one liquidity-provider option quote as a read-only record that the constructor builds in
' full by copying its eighteen arguments into private fields. Every property is Private and
' implements ILPOptionQuote, so the values can be reached only through that interface. Optional
' values use nullable types, which lets a consumer tell an absent mid premium, strike, delta or
' date from a real value. Premium, volatility and tradeable always hold some value. The quote can
' carry a linked hedge quote, which is read back through the hedge property.
Imports FxBPricesInterfaces


Namespace FxBPrices
    Public Class CLPOptionQuote
        Implements ILPOptionQuote

        Private ReadOnly Property DeliveryDate As Date? Implements ILPOptionQuote.DeliveryDate
            Get
                Return m_deliveryDate
            End Get
        End Property

        Private ReadOnly Property Delta As Double? Implements ILPOptionQuote.Delta
            Get
                Return m_delta
            End Get
        End Property

        Private ReadOnly Property Maturity As String Implements ILPOptionQuote.Maturity
            Get
                Return m_maturity
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when no mid value was supplied, and it is kept apart from premium, which
        ''' is a plain Double with no absent state.
        ''' </summary>
        Private ReadOnly Property midPremium As Double? Implements ILPOptionQuote.midPremium
            Get
                Return m_midPremium
            End Get
        End Property

        Private ReadOnly Property PremiumCurrency As String Implements ILPOptionQuote.PremiumCurrency
            Get
                Return m_premiumCurrency
            End Get
        End Property

        Private ReadOnly Property PremiumDate As Date? Implements ILPOptionQuote.PremiumDate
            Get
                Return m_premiumDate
            End Get
        End Property

        Private ReadOnly Property QuoteID As String Implements ILPOptionQuote.QuoteID
            Get
                Return m_quoteId
            End Get
        End Property

        Private ReadOnly Property QuoteReqID As String Implements ILPOptionQuote.QuoteReqID
            Get
                Return m_quoteReqId
            End Get
        End Property

        Private ReadOnly Property Strike As Double? Implements ILPOptionQuote.Strike
            Get
                Return m_strike
            End Get
        End Property

        Private ReadOnly Property Symbol As String Implements ILPOptionQuote.Symbol
            Get
                Return m_symbol
            End Get
        End Property

        Private ReadOnly Property Tradeable As Boolean Implements ILPOptionQuote.Tradeable
            Get
                Return m_tradeable
            End Get
        End Property

        Private ReadOnly Property TradeDate As Date? Implements ILPOptionQuote.TradeDate
            Get
                Return m_tradeDate
            End Get
        End Property

        Private ReadOnly Property TradingSessionID As String Implements ILPOptionQuote.TradingSessionID
            Get
                Return m_tradingSessionId
            End Get
        End Property

        Private ReadOnly Property validUntil As Date? Implements ILPOptionQuote.validUntil
            Get
                Return m_validUntil
            End Get
        End Property

        ''' <summary>
        ''' Arguments are positional, and several neighbours share a type, such as pMidPremium and
        ''' pPremium, or pTradeDate, pPremiumDate and pDeliveryDate, so swapping them still
        ''' compiles. pHedge is ByRef but is only read, so the caller's variable is left as it was.
        ''' </summary>
        Public Sub New(pPriceType As FxBPricesInterfaces.PriceValueTypes, pSymbol As String, pMidPremium As Double?, pTradeDate As Date?, pQuoteId As String, pQuoteReqId As String, pMaturity As String, pPremium As Double, pPremiumDate As DateTime?, pDeliveryDate As Date?, pTradingSessionId As String, pPremiumCurrency As String, pVolatility As Double, pDelta As Double?, pStrike As Double?, pTradeable As Boolean, pValidUntil As Date?, ByRef pHedge As ILPHedgeQuote)
            m_priceType = pPriceType
            m_symbol = pSymbol
            m_midPremium = pMidPremium
            m_tradeDate = pTradeDate
            m_quoteId = pQuoteId
            m_quoteReqId = pQuoteReqId
            m_maturity = pMaturity
            m_premium = pPremium
            m_premiumDate = pPremiumDate
            m_deliveryDate = pDeliveryDate
            m_tradingSessionId = pTradingSessionId
            m_premiumCurrency = pPremiumCurrency
            m_volatility = pVolatility
            m_delta = pDelta
            m_strike = pStrike
            m_tradeable = pTradeable
            m_validUntil = pValidUntil
            ' Nothing is accepted here and is later returned unchanged by the hedge property.
            m_hedge = pHedge

        End Sub

        ''' <summary>
        ''' These fields are declared after the constructor and in a different order from its
        ''' parameters, and only the constructor writes them.
        ''' </summary>
        Private m_deliveryDate As Date?
        Private m_delta As Double?
        Private m_maturity As String
        Private m_midPremium As Double?
        Private m_premium As Double
        Private m_premiumCurrency As String
        Private m_premiumDate As DateTime?
        Private m_quoteId As String
        Private m_quoteReqId As String
        Private m_strike As Double?
        Private m_symbol As String
        Private m_tradeable As Boolean
        Private m_tradeDate As Date?
        Private m_tradingSessionId As String
        Private m_validUntil As Date?

        ''' <summary>
        ''' m_volatility has no nullable form, so a caller without a volatility must still pass a
        ''' number, and a reader cannot tell that number from a real one.
        ''' </summary>
        Private m_priceType As FxBPricesInterfaces.PriceValueTypes
        Private m_volatility As Double
        Private m_hedge As ILPHedgeQuote

        Private ReadOnly Property hedge As ILPHedgeQuote Implements ILPOptionQuote.hedge
            Get
                Return m_hedge
            End Get
        End Property

        Private ReadOnly Property premium As Double Implements ILPOptionQuote.premium
            Get
                Return m_premium
            End Get
        End Property

        ''' <summary>
        ''' Returns the value passed as pPriceType, and nothing here checks it against the other
        ''' fields.
        ''' </summary>
        Private ReadOnly Property priceType As PriceValueTypes Implements ILPOptionQuote.priceType
            Get
                Return m_priceType
            End Get
        End Property

        Private ReadOnly Property volatility As Double Implements ILPOptionQuote.volatility
            Get
                Return m_volatility
            End Get
        End Property
    End Class

End Namespace
