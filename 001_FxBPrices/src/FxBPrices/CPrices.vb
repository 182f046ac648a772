Imports FxBPricesInterfaces

Namespace FxBPrices

    ''' <summary>
    ''' The prices of one symbol at one time, as the pricing server sends them (a PriceRecord) or
    ''' as a caller fills them in. A Mid that is not set is the middle of the bid and the ask, or
    ''' the bid where no ask is set (an exchange rate, which CExchangeRate gives as its bid).
    ''' </summary>
    Public Class CPrices
        Implements IPrices, IDisposable

        ''' <summary>
        ''' A price in three forms: raw as received, the same before rounding, and as adjusted
        ''' (for example widened to a minimum spread).
        ''' </summary>
        Public Class spotPriceCacheBase
            Public ReadOnly Raw As Double
            Public ReadOnly Unrounded As Double
            Public ReadOnly Adjusted As Double

            Public Sub New(raw As Double, unrounded As Double, adjusted As Double)
                Me.Raw = raw
                Me.Unrounded = unrounded
                Me.Adjusted = adjusted
            End Sub
        End Class

        Private ReadOnly _values As New Dictionary(Of PriceValueTypes, Double)
        Private _symbol As String
        Private _symbolLongName As String

        ''' <summary>source: a PriceRecord to copy, or Nothing for empty prices.</summary>
        Public Sub New(source As Object)
            Dim record As PriceRecord = TryCast(source, PriceRecord)
            If record Is Nothing Then Return
            For Each value As KeyValuePair(Of PriceValueTypes, Double) In record.Values
                _values(value.Key) = value.Value
            Next
            _symbol = record.Symbol
            _symbolLongName = record.SymbolLongName
            BankName = record.BankName
            TradeDate = record.TradeDate
            EntryDate = record.EntryDate
        End Sub

        Public Property PriceData(priceType As PriceValueTypes) As Double Implements IPrices.PriceData
            Get
                Dim value As Double
                SyncLock _values
                    If _values.TryGetValue(priceType, value) Then Return value
                    If priceType = PriceValueTypes.Mid Then Return If(_values.ContainsKey(PriceValueTypes.Ask), (PriceData(PriceValueTypes.Bid) + PriceData(PriceValueTypes.Ask)) / 2, PriceData(PriceValueTypes.Bid))
                End SyncLock
                Return 0
            End Get
            Set(value As Double)
                SyncLock _values
                    _values(priceType) = value
                End SyncLock
            End Set
        End Property

        Public Property BankName As String Implements IPrices.BankName
        Public Property TradeDate As Date Implements IPrices.TradeDate
        Public Property EntryDate As Date Implements IPrices.EntryDate

        Public ReadOnly Property Symbol As String Implements IPrices.Symbol
            Get
                Return _symbol
            End Get
        End Property

        Public ReadOnly Property SymbolLongName As String Implements IPrices.SymbolLongName
            Get
                Return _symbolLongName
            End Get
        End Property

        ''' <summary>
        ''' Figures of the day: change of the mid against the previous close (in points or as a
        ''' fraction), the day's range and its middle, and the spread.
        ''' </summary>
        Public Function CalcData(calcType As CalcValueTypes) As Double Implements IPrices.CalcData
            Dim close As Double = PriceData(PriceValueTypes.ePriceClose)
            Select Case calcType
                Case CalcValueTypes.point
                    Return If(close = 0, 0, PriceData(PriceValueTypes.Mid) - close)
                Case CalcValueTypes.percent
                    Return If(close = 0, 0, (PriceData(PriceValueTypes.Mid) - close) / close)
                Case CalcValueTypes.range
                    Return PriceData(PriceValueTypes.high) - PriceData(PriceValueTypes.low)
                Case CalcValueTypes.high_low_mid
                    Return (PriceData(PriceValueTypes.high) + PriceData(PriceValueTypes.low)) / 2
                Case Else
                    Return PriceData(PriceValueTypes.Ask) - PriceData(PriceValueTypes.Bid)
            End Select
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock _values
                _values.Clear()
            End SyncLock
        End Sub

    End Class

End Namespace
