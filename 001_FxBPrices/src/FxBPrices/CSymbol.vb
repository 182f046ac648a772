Imports FxBPricesInterfaces

Namespace FxBPrices

    ''' <summary>
    ''' A symbol the pricing server quotes.
    ''' </summary>
    Public Class CSymbol
        Implements ISymbol

        Private ReadOnly _record As SymbolRecord

        Public Sub New(record As SymbolRecord)
            _record = record
        End Sub

        ''' <summary>
        ''' With fractional, one unit of the last decimal place (0.00001 for five places);
        ''' otherwise the pip, ten such units (0.0001).
        ''' </summary>
        Public Function GetPipSize(fractional As Boolean) As Double
            Return Math.Pow(10, -(DecimalPlaces - If(fractional, 0, 1)))
        End Function

        Public ReadOnly Property ID As Integer Implements ISymbol.ID
            Get
                Return _record.ID
            End Get
        End Property

        Public ReadOnly Property Symbol As String Implements ISymbol.Symbol
            Get
                Return _record.Symbol
            End Get
        End Property

        Public ReadOnly Property SymbolLongName As String Implements ISymbol.SymbolLongName
            Get
                Return _record.SymbolLongName
            End Get
        End Property

        Public ReadOnly Property SymbolDescription As String Implements ISymbol.SymbolDescription
            Get
                Return _record.SymbolDescription
            End Get
        End Property

        Public ReadOnly Property BaseCurrency As String Implements ISymbol.BaseCurrency
            Get
                Return _record.BaseCurrency
            End Get
        End Property

        Public ReadOnly Property CCY1 As String Implements ISymbol.CCY1
            Get
                Return _record.CCY1
            End Get
        End Property

        Public ReadOnly Property CCY2 As String Implements ISymbol.CCY2
            Get
                Return _record.CCY2
            End Get
        End Property

        Public ReadOnly Property IsG10 As Boolean Implements ISymbol.IsG10
            Get
                Return _record.IsG10
            End Get
        End Property

        Public ReadOnly Property DecimalPlaces As Integer Implements ISymbol.DecimalPlaces
            Get
                Return _record.DecimalPlaces
            End Get
        End Property

        Public ReadOnly Property AssetType As AssetTypes Implements ISymbol.AssetType
            Get
                Return _record.AssetType
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The symbols of the pricing server, by position (1-based) and by name (short or long).
    ''' </summary>
    Public Class CSymbolCollection
        Implements ISymbolCollection

        Private ReadOnly _list As New List(Of ISymbol)
        Private ReadOnly _byName As New Dictionary(Of String, ISymbol)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(symbols As IEnumerable(Of ISymbol))
            For Each s As ISymbol In symbols
                _list.Add(s)
                _byName(s.Symbol) = s
                If Not String.IsNullOrEmpty(s.SymbolLongName) Then _byName(s.SymbolLongName) = s
            Next
        End Sub

        Public Function Count() As Integer Implements ISymbolCollection.Count
            Return _list.Count
        End Function

        Default Public ReadOnly Property Item(Index As Integer) As ISymbol Implements ISymbolCollection.Item
            Get
                Return _list(Index - 1)
            End Get
        End Property

        ''' <summary>Nothing for an unknown symbol.</summary>
        Default Public ReadOnly Property Item(Symbol As String) As ISymbol Implements ISymbolCollection.Item
            Get
                Dim result As ISymbol = Nothing
                If Symbol IsNot Nothing Then _byName.TryGetValue(Symbol, result)
                Return result
            End Get
        End Property

        Public Function Contains(Symbol As String) As Boolean Implements ISymbolCollection.Contains
            Return Symbol IsNot Nothing AndAlso _byName.ContainsKey(Symbol)
        End Function

    End Class

End Namespace
