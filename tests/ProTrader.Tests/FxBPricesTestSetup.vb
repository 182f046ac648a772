Imports BridgeTraderInterfaces
Imports FxBPrices
Imports FxBPricesInterfaces

''' <summary>
''' What the 001 tests share: the calendar with the shipped FXCMD.fx, a pricing link that knows
''' only EURUSD, and company prices made the way CCompanyPricesCol reads them.
''' </summary>
Friend Module FxBPricesTestSetup

    ''' <summary>Loads FXCMD.fx from beside FxBPrices.dll; throws when it holds no days.</summary>
    Friend ReadOnly Calendar As New CFXCalendar(True)

    Friend Class TestRemote
        Implements IFxBPricesRemote2

        Public ReadOnly Property BridgeTraderLink As IBridgeTrader Implements IFxBPricesRemote2.BridgeTraderLink
        Public ReadOnly Property Calendar As IFXCalendar Implements IFxBPricesRemote2.Calendar
            Get
                Return FxBPricesTestSetup.Calendar
            End Get
        End Property

        Public Function GetAllSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetAllSymbols
            Return New CSymbolCollection({New CSymbol(New SymbolRecord With {.Symbol = "EURUSD", .SymbolLongName = "EUR/USD", .CCY1 = "EUR", .CCY2 = "USD", .DecimalPlaces = 5})})
        End Function

        Public Function GetExchangeRate(Symbol As String, BaseCurrency As String, dateRequest As Date) As IPrices Implements IFxBPricesRemote2.GetExchangeRate
            Throw New NotSupportedException()
        End Function
    End Class

    ''' <summary>The company prices of an account for EURUSD, with the settings XML given (may be empty).</summary>
    Friend Function CompanyPrices(account As String, settingsXml As String) As ICompanyPrices
        Dim collection As ICompanyPricesCollection = New CCompanyPricesCol(New TestRemote, False)
        collection.ImportXml("<CompanyPricesCol><CompanyPrices Account=""" & account & """ Symbol=""EURUSD"">" & settingsXml & "</CompanyPrices></CompanyPricesCol>")
        Return collection.Item(1)
    End Function

    ''' <summary>Adds one settings entry per (expiry, at-the-money volatility) to model 0.</summary>
    Friend Sub AddSettings(prices As ICompanyPrices, entryDate As Date, ParamArray entries As Tuple(Of Date, Double)())
        Dim model As ICompanySettings = prices.SettingsModels(0)
        If model Is Nothing Then model = New CCompanySettings(prices)
        For Each entry As Tuple(Of Date, Double) In entries
            Dim settings As New CPricesSettings(prices, prices.Calendar) With {.EntryDate = entryDate, .ExpirationDate = entry.Item1}
            settings.SettingsData(SettingValueTypes.AtmVolatility) = entry.Item2
            settings.SettingsData(SettingValueTypes.PutSkew) = 0.01
            model.Add(settings)
        Next
        prices.SettingsModels.Add(model)
    End Sub

End Module
