' Holds one liquidity-provider hedge quote as a read-only value. The constructor copies its six
' inputs into private fields, and callers can read them back only through ILPHedgeQuote, because
' every property is Private. The DataMember names sit on the fields rather than on the properties,
' so the serializer writes and reads the fields directly under those short names.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Namespace FxBPrices
    <Runtime.Serialization.DataContract()> Public Class CLPHedgeQuote
        Implements ILPHedgeQuote

        ''' <summary>
        ''' Renaming a field is harmless, but changing a name:= string changes the serialized form,
        ''' so both ends must agree. DataContractSerializer fills these fields on read without
        ''' running the constructor.
        ''' </summary>
        <Runtime.Serialization.DataMember(name:="amount")> Private m_amount As Double
        <Runtime.Serialization.DataMember(name:="amountcur")> Private m_currency As String
        <Runtime.Serialization.DataMember(name:="delivery")> Private m_delivery As DateTime
        <Runtime.Serialization.DataMember(name:="hedgetype")> Private m_hedgetype As HedgeType
        <Runtime.Serialization.DataMember(name:="rate")> Private m_rate As Double
        <Runtime.Serialization.DataMember(name:="buyind")> Private m_buyind As BridgeTraderBuyIndicator

        ''' <summary>
        ''' No argument is checked, so a Nothing Currency or a default Delivery is stored exactly as
        ''' given.
        ''' </summary>
        Public Sub New(Type As HedgeType, Amount As Double, Currency As String, Rate As Double, Delivery As DateTime, Buyind As BridgeTraderBuyIndicator)
            m_hedgetype = Type
            m_amount = Amount
            m_currency = Currency
            m_rate = Rate
            m_delivery = Delivery
            m_buyind = Buyind
        End Sub

        Private ReadOnly Property Amount As Double Implements ILPHedgeQuote.Amount
            Get
                Return m_amount
            End Get
        End Property

        Private ReadOnly Property AmountCurrency As String Implements ILPHedgeQuote.AmountCurrency
            Get
                Return m_currency
            End Get
        End Property

        Private ReadOnly Property Delivery As Date Implements ILPHedgeQuote.Delivery
            Get
                Return m_delivery
            End Get
        End Property

        Private ReadOnly Property HedgeTradeType As HedgeType Implements ILPHedgeQuote.HedgeTradeType
            Get
                Return m_hedgetype
            End Get
        End Property

        Private ReadOnly Property Rate As Double Implements ILPHedgeQuote.Rate
            Get
                Return m_rate
            End Get
        End Property

        Private ReadOnly Property BuyIndicator As BridgeTraderBuyIndicator Implements ILPHedgeQuote.BuyIndicator
            Get
                Return m_buyind
            End Get
        End Property
    End Class
End Namespace
