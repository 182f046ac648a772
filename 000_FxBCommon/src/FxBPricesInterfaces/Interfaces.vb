Imports BridgeTraderInterfaces

Namespace FxBPricesInterfaces

    ''' <summary>
    ''' Prices, settings and calendar of one account and symbol.
    ''' </summary>
    Public Interface ICompanyPrices
        Function CleanOldCaches(ageMilliseconds As Double, ByRef Status As String) As Integer
        ReadOnly Property Calendar As IFXCalendar
        Property Prices As IPrices
        ReadOnly Property Settings As ICompanySettings
        ReadOnly Property SettingsModels As ICompanySettingsCollection
        ReadOnly Property Symbol As ISymbol
        Property ExportOptions As ExportOptionValues
        Property XMLFormat As FxBXMLFormat
    End Interface

    Public Interface ICompanyPricesCollection
        Sub Add(CompanyPrices As ICompanyPrices)
        ReadOnly Property Count As Integer
        Property ExportOptions As ExportOptionValues
        Function ExportXml() As String
        Sub ImportXml(Xml As String)
        ''' <summary>1-based.</summary>
        ReadOnly Property Item(Index As Integer) As ICompanyPrices
        Property OnlyExportIDs As Boolean
        Sub Remove(Index As Integer)
        Property XMLFormat As FxBXMLFormat
    End Interface

    ''' <summary>
    ''' The settings of one symbol, one entry per expiry; enumerates its IPricesSettings.
    ''' </summary>
    Public Interface ICompanySettings
        Inherits IEnumerable
        Sub Add(pSettings As IPricesSettings)
        Sub Clear()
        Property CompanyID As Short
        ReadOnly Property Count As Integer
        Function ExportXml() As String
        Function ExportXmlDiff(CompanySettings As ICompanySettings) As String
        Function GetSAMData(samType As SAMDataValues) As Double
        Sub setSAMData(samType As SAMDataValues, newValue As Double)
        Sub ImportXml(Xml As String)
        Sub ImportXmlMerge(Xml As String)
        ReadOnly Property PricesSettings(ExpiryDate As Date) As IPricesSettings
        ReadOnly Property PricesSettings(Month As Short) As IPricesSettings
        ReadOnly Property PricesSettings(Tenor As String, todayUTC As Date) As IPricesSettings
        Property OnlyExportSettingsGIDs As Boolean
        Property SamGID As String
        Property Symbol As String
        Property XMLFormat As FxBXMLFormat
    End Interface

    Public Interface ICompanySettingsCollection
        Inherits IEnumerable
        Sub Add(CompanySettings As ICompanySettings)
        ReadOnly Property Count As Integer
        Function ExportXML() As String
        Function ExportXmlDiff(CompanySettingsCollection As ICompanySettingsCollection) As String
        Sub ImportXML(Xml As String)
        Sub ImportXmlMerge(XML As String)
        ReadOnly Property MaxEntryDate As Date
        ReadOnly Property ModelNumbers As Integer()
        Property OnlyExportSettingsGIDs As Boolean
        Sub Remove(ModelNumber As Integer)
        Default ReadOnly Property SettingsData(ModelNumber As Integer) As ICompanySettings
        Property UseSettingsModel As Integer
        Property XMLFormat As FxBXMLFormat
    End Interface

    ''' <summary>
    ''' The pricing-model settings of one expiry.
    ''' </summary>
    Public Interface IPricesSettings
        Property EntryDate As Date
        Property ExpirationDate As Date
        Property SettingsData(SettingType As SettingValueTypes) As Double
        ReadOnly Property MinimumStrike(feedType As FeedTypes) As Double
        ReadOnly Property MaximumStrike(feedType As FeedTypes) As Double
        Function ExportXml() As String
        Sub ImportXml(Xml As String)
        Sub ImportXmlMerge(Xml As String)
        Property OnlyExportGIDs As Boolean
        Property XMLFormat As FxBXMLFormat
    End Interface

    Public Interface IFXCalendar
        Function BusinessDaysCount(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Integer
        Function BusinessDaysCount(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Integer
        Function CalendarDaysCount(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Integer
        Function CalendarDaysCount(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Integer
        Function CalendarDaysFractional(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Double
        Function CurrentBusinessDay(todayUTC As Date, ccy1 As String, ccy2 As String, forceUSDRolltime As Boolean) As Date
        Function CurrentCalendarDay(todayUTC As Date, ccy1 As String, ccy2 As String, forceUSDRolltime As Boolean) As Date
        Function DeliveryDate(ccy1 As String, ccy2 As String, expiryDate As Date) As Date
        Function ExpiryDate(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Date
        Function IsValidExpiryDay(expiryUTC As Date, ccy1 As String, ccy2 As String) As Boolean
        Function RollTimeUTC(inputDateUTC As Date, ccy1 As String, ccy2 As String, forceUSDRolltime As Boolean) As Date
        Function SpotDate(ccy1 As String, ccy2 As String, horizonDate As Date) As Date
        Function VolatilityWeight(todayUTC As Date, tenor As String, ccy1 As String, ccy2 As String) As Double
        Function VolatilityWeight(todayUTC As Date, expiryUTC As Date, ccy1 As String, ccy2 As String) As Double
    End Interface

    ''' <summary>
    ''' One option of an account: premium, greeks and dates.
    ''' </summary>
    Public Interface IOptionQuote
        Property CacheTimeout_ms As Integer
        Property CutTime As TimeSpan
        ReadOnly Property DateOfOption As Date
        ReadOnly Property DaysToExpire As Double
        ReadOnly Property DaysToExpireWhole As Long
        ReadOnly Property DeliveryDate As Date
        ReadOnly Property SettlementDate As Date
        Property Delta As Double
        Property ExpirationDate As Date
        Property OptionType As fxbOptionType
        Property StrikePrice As Double
        Sub SetStrikeFromDelta(newDelta As Double)
        Function ForwardRate(priceType As PriceValueTypes) As Double
        Function PriceData(priceType As PriceValueTypes) As Double
        Function PriceDataUnrounded(priceType As PriceValueTypes) As Double
        Function SpotIntrinsicValue(priceType As PriceValueTypes) As Double
        Function UnderlyingValue(priceType As PriceValueTypes) As Double
        Function GreekData(greekType As GreekValueTypes) As Double
        Function GreekData(greekType As GreekValueTypes, priceType As PriceValueTypes) As Double
        Function GreekDataRaw(greekType As GreekValueTypes) As Double
        Function GreekDataRaw(greekType As GreekValueTypes, priceType As PriceValueTypes) As Double
        Function OptionCalcData(calcType As OptionCalcValueTypes) As Double
        Function CalcData(calcType As CalcValueTypes) As Double
        Function Status(Optional priceType As PriceValueTypes = PriceValueTypes.NoPriceValueType) As PriceDataStatus
        Property CalculateAllPriceTypes As Boolean
        ReadOnly Property Symbol As String
        ReadOnly Property SymbolLongName As String
    End Interface

    ''' <summary>
    ''' The options of one expiry, one per strike, in ascending strike order.
    ''' </summary>
    Public Interface IOptionQuoteRange
        Function Count() As Integer
        Default ReadOnly Property Item(Index As Integer) As IOptionQuote
        ReadOnly Property AtTheMoneyIndex As Integer
    End Interface

    ''' <summary>
    ''' Current (or historic) prices of one symbol.
    ''' </summary>
    Public Interface IPrices
        Property PriceData(priceType As PriceValueTypes) As Double
        Property BankName As String
        Property TradeDate As Date
        Property EntryDate As Date
        ReadOnly Property Symbol As String
        ReadOnly Property SymbolLongName As String
        Function CalcData(calcType As CalcValueTypes) As Double
    End Interface

    Public Interface ISymbol
        ReadOnly Property ID As Integer
        ReadOnly Property SymbolLongName As String
        ReadOnly Property BaseCurrency As String
        ReadOnly Property CCY1 As String
        ReadOnly Property CCY2 As String
        ReadOnly Property IsG10 As Boolean
        ReadOnly Property Symbol As String
        ReadOnly Property SymbolDescription As String
        ReadOnly Property DecimalPlaces As Integer
        ReadOnly Property AssetType As AssetTypes
    End Interface

    Public Interface ISymbolCollection
        Function Count() As Integer
        ''' <summary>1-based.</summary>
        Default ReadOnly Property Item(Index As Integer) As ISymbol
        Default ReadOnly Property Item(Symbol As String) As ISymbol
        Function Contains(Symbol As String) As Boolean
    End Interface

    ''' <summary>
    ''' What the exchange-rate lookup needs from the pricing server.
    ''' </summary>
    Public Interface IExchangeRate
        Function ServerDateTime() As Date
        Function Symbols() As ISymbolCollection
        Function GetCurrentPrice(Symbol As String) As IPrices
        Function GetHistoricPrice(Symbol As String, PriceDate As Date) As IPrices
        Sub Log(Message As String)
    End Interface

    ''' <summary>
    ''' The pricing server's client.
    ''' </summary>
    Public Interface IFxBPricesRemote2
        ReadOnly Property BridgeTraderLink As IBridgeTrader
        ReadOnly Property Calendar As IFXCalendar
        Function GetAllSymbols() As ISymbolCollection
        Function GetExchangeRate(Symbol As String, BaseCurrency As String, dateRequest As Date) As IPrices
    End Interface

    ''' <summary>
    ''' An option quote of a liquidity provider.
    ''' </summary>
    Public Interface ILPOptionQuote
        ReadOnly Property DeliveryDate As Date?
        ReadOnly Property PremiumDate As Date?
        ReadOnly Property TradeDate As Date?
        ReadOnly Property validUntil As Date?
        ReadOnly Property Delta As Double?
        ReadOnly Property Strike As Double?
        ReadOnly Property midPremium As Double?
        ReadOnly Property Maturity As String
        ReadOnly Property PremiumCurrency As String
        ReadOnly Property QuoteID As String
        ReadOnly Property QuoteReqID As String
        ReadOnly Property Symbol As String
        ReadOnly Property TradingSessionID As String
        ReadOnly Property Tradeable As Boolean
        ReadOnly Property hedge As ILPHedgeQuote
        ReadOnly Property premium As Double
        ReadOnly Property volatility As Double
        ReadOnly Property priceType As PriceValueTypes
    End Interface

    ''' <summary>
    ''' The spot hedge that comes with a liquidity provider's option quote.
    ''' </summary>
    Public Interface ILPHedgeQuote
        ReadOnly Property Amount As Double
        ReadOnly Property Rate As Double
        ReadOnly Property AmountCurrency As String
        ReadOnly Property Delivery As Date
        ReadOnly Property HedgeTradeType As HedgeType
        ReadOnly Property BuyIndicator As BridgeTraderBuyIndicator
    End Interface

End Namespace
