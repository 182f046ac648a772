Namespace FxBPricesInterfaces

    ''' <summary>
    ''' The pricing server's remoting object, as its client (FxBPrices.CPricesRemote) calls it. The
    ''' server sends symbols, prices and each account's settings; the client prices options itself.
    ''' </summary>
    Public Interface IFxBPricesServer
        Inherits FxBRemotingClient.IFxBRemotingServer
        ''' <summary>
        ''' Registers the client's callback; the server then pushes each new price of a symbol as
        ''' a PriceRecord (BatchUpdateEvent).
        ''' </summary>
        Sub AttachClient(SessionID As String, ClientCallbackName As String)
        Function GetSymbols() As SymbolRecord()
        ''' <summary>Nothing when the symbol has no price.</summary>
        Function GetCurrentPrice(Symbol As String) As PriceRecord
        ''' <summary>The last price at or before PriceDate; Nothing when there is none.</summary>
        Function GetHistoricPrice(Symbol As String, PriceDate As Date) As PriceRecord
        ''' <summary>
        ''' The pricing-model settings of an account for a symbol, as the XML of
        ''' ICompanySettingsCollection.ExportXML; empty when there are none.
        ''' </summary>
        Function GetCompanySettings(AccountNumber As String, Symbol As String) As String
        ''' <summary>
        ''' The account's values for a symbol that the settings XML does not carry (contract size,
        ''' margin percents, trading increments, interest), which the client sets on its settings.
        ''' </summary>
        Function GetAccountValues(AccountNumber As String, Symbol As String) As Dictionary(Of SAMDataValues, Double)
    End Interface

    <Serializable>
    Public Class SymbolRecord
        Public ID As Integer
        Public Symbol As String
        Public SymbolLongName As String
        Public SymbolDescription As String
        Public BaseCurrency As String
        Public CCY1 As String
        Public CCY2 As String
        Public IsG10 As Boolean
        Public DecimalPlaces As Integer
        Public AssetType As AssetTypes
    End Class

    <Serializable>
    Public Class PriceRecord
        Public Symbol As String
        Public SymbolLongName As String
        Public BankName As String
        Public TradeDate As Date
        Public EntryDate As Date
        Public Values As New Dictionary(Of PriceValueTypes, Double)
    End Class

End Namespace
