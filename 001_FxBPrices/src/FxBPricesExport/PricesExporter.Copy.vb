Imports FxBPrices
Imports FxBPricesInterfaces

Namespace FxBPricesExport
Partial Friend Class PricesExporter

    ''' <summary>
    ''' A copy of parent's header, values and settings (each with its Version) for the settings
    ''' owner, so that it prices with parent's settings as they are now.
    ''' </summary>
    Public Sub New(ByVal parent As PricesExporter, ByVal owner As ICompanySettings)
        _companyPrices = parent._companyPrices
        _calendar = parent._calendar
        _symbol = parent._symbol
        _formatCode = parent._formatCode
        _title = parent._title
        _text = parent._text
        _onlyExportGids = parent._onlyExportGids
        _xmlFormat = parent._xmlFormat
        SyncLock parent._values
            _values = New Generic.SortedList(Of Byte, Double)(parent._values)
        End SyncLock
        _settings = New Generic.SortedList(Of Date, IPricesSettings)
        SyncLock DirectCast(parent._settings, ICollection).SyncRoot
            For Each entry As Generic.KeyValuePair(Of Date, IPricesSettings) In parent._settings
                _settings(entry.Key) = CType(entry.Value, CPricesSettings).Clone()
            Next
        End SyncLock
    End Sub

    ''' <summary>An account value (SAMDataValues); 0 when not set.</summary>
    Friend Function GetDataValue(ByVal valueType As SAMDataValues) As Double
        Dim value As Double
        SyncLock _values
            _values.TryGetValue(CByte(valueType), value)
        End SyncLock
        Return value
    End Function

    Friend Sub SetDataValue(ByVal valueType As SAMDataValues, ByVal value As Double)
        SyncLock _values
            _values(CByte(valueType)) = value
        End SyncLock
    End Sub

End Class
End Namespace
