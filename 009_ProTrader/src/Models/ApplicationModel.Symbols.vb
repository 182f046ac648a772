Imports FxBPricesInterfaces

Namespace Global.Models.Application

    Partial Public Class ApplicationModel

        ''' <summary>The symbol's short name (EURUSD), given either name; Nothing for a symbol the pricing server does not have.</summary>
        Public Shared Function SymbolShortName(ByVal symbol As String) As String
            Dim found As ISymbol = FindSymbol(symbol)
            Return If(found Is Nothing, Nothing, found.Symbol)
        End Function

        ''' <summary>The symbol's long name (EUR/USD), given either name; Nothing for a symbol the pricing server does not have.</summary>
        Public Shared Function SymbolLongName(ByVal symbol As String) As String
            Dim found As ISymbol = FindSymbol(symbol)
            Return If(found Is Nothing, Nothing, found.SymbolLongName)
        End Function

        Private Shared Function FindSymbol(ByVal symbol As String) As ISymbol
            If SymbolsCompany Is Nothing OrElse String.IsNullOrEmpty(symbol) Then Return Nothing
            For i As Integer = 1 To SymbolsCompany.Count
                Dim item As ISymbol = SymbolsCompany(i)
                If item.Symbol = symbol OrElse item.SymbolLongName = symbol Then Return item
            Next
            Return Nothing
        End Function

    End Class

End Namespace
