Imports System.Globalization

Namespace Utilities

    ''' <summary>
    ''' Prices and amounts as the screens show them, in the invariant culture. Prices take their
    ''' symbol's decimals; other amounts are grouped by thousands.
    ''' </summary>
    Public Module Format

        ''' <param name="groupDigits">True groups the whole part by thousands.</param>
        Public Function FormatPrice(ByVal value As Double, ByVal symbol As String, ByVal groupDigits As Boolean) As String
            Dim decimals As Integer = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol)
            Return DoubleToStr(value, If(groupDigits, DecimalFormatString(decimals), PlainFormatString(decimals)))
        End Function

        Public Function PriceFormatString(ByVal symbol As String) As String
            Return PlainFormatString(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol))
        End Function

        Public Function FormatNonPriceValue(ByVal value As Double) As String
            Return DoubleToStr(value, NonPriceValueFormatString(value))
        End Function

        ''' <summary>Whole amounts show no decimals, others two.</summary>
        Public Function NonPriceValueFormatString(ByVal value As Double) As String
            Return DecimalFormatString(If(value = Math.Truncate(value), 0, 2))
        End Function

        ''' <summary>A custom format grouping thousands with the given decimals: 2 gives "#,##0.00".</summary>
        Public Function DecimalFormatString(ByVal decimals As Integer) As String
            Return "#,##" & PlainFormatString(decimals)
        End Function

        Public Function FormatValueWithDecimals(ByVal value As Double, ByVal decimals As Integer) As String
            Return DoubleToStr(value, DecimalFormatString(decimals))
        End Function

        Public Function DoubleToStr(ByVal value As Double, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        Private Function PlainFormatString(ByVal decimals As Integer) As String
            Return If(decimals > 0, "0." & New String("0"c, decimals), "0")
        End Function

    End Module

End Namespace
