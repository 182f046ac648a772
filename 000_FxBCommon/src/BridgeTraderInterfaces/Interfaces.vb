Imports System.Xml
Imports FxBPricesInterfaces

Namespace BridgeTraderInterfaces

    ''' <summary>
    ''' The trading server's client: login, settings, accounts, orders, reports.
    ''' </summary>
    Public Interface IBridgeTrader
        Function AccountOptionQuote(AccountNumber As String, Symbol As String, ExpirationDate As Date, Strike As Double, isPut As Boolean, Strategy As OptionStrategies, Barrier As Double) As IOptionQuote
        Function AccountOptionQuote(AccountNumber As String, Symbol As String, ExpirationDate As Date, CutTime As TimeSpan?, Strike As Double, isPut As Boolean, Strategy As OptionStrategies, Barrier As Double) As IOptionQuote
        ReadOnly Property Accounts As IBTAccounts
        ReadOnly Property AppPrefix As String
        ReadOnly Property BaseCurrency As String
        ReadOnly Property CanGroupTrade As Boolean
        ReadOnly Property CanOverrideCommission As Boolean
        ReadOnly Property CanTradeCash As Boolean
        ReadOnly Property CanTradeForOthers As Boolean
        ReadOnly Property CanTradeOptions As Boolean
        ReadOnly Property CanViewPremiumCharts As Boolean
        ReadOnly Property CashRoundingLength As Integer
        ReadOnly Property ChatSupportID As String
        ReadOnly Property ChatURL As String
        Function ClosingDateTime(referenceDate As Date) As Date
        Function OpeningDateTime(referenceDate As Date) As Date
        ReadOnly Property CompanyID As Integer
        Function ConfigureFxBRemote() As IFxBPricesRemote2
        Sub ConfigureFxBRemoteByRef(ByRef FxBRemote As IFxBPricesRemote2)
        ReadOnly Property CurrentLocale As IBridgeTraderLocale
        Function CustomerList(OfficeNumber As String) As String()
        ReadOnly Property DisableOpenSellOptions As Boolean
        Sub Dispose()
        Function Execute(orders As IOrders) As IOrders
        Sub ExecuteAsync(orders As IOrders)
        Event ExecutionStatus As ExecutionStatusEventHandler
        Function GetPage(URI As String, queryString As String) As String
        Function GetPerson(personNumber As String) As IBridgeTraderPerson
        ReadOnly Property GroupNumber As Integer
        Sub Init(url As String, AppName As String, AppPrefix As String, SessionID As String, UserID As String, Password As String, ConnectToBTRemoting As Boolean)
        ReadOnly Property IsDealer As Boolean
        ReadOnly Property IsDemo As Boolean
        Sub Login(AppName As String, UserID As String, Password As String)
        Sub LoginWithSession(AppName As String, SessionID As String)
        Sub Logout()
        ReadOnly Property MarginPercentMaintenance As Double
        ReadOnly Property MarginPercentMinimum As Double
        ReadOnly Property MaxCommission As Double
        ReadOnly Property MaxOrderQuantity As Integer
        Function MinimumAppVersion(appType As BridgeTraderAppVersionType) As String
        Property MinimumServerVersion As String
        ReadOnly Property OfficeNumber As String
        ReadOnly Property OptionsWorksName As String
        ReadOnly Property OptionsWorksURL As String
        ReadOnly Property PersonLevel As Integer
        ReadOnly Property PersonType As BridgeTraderPersonTypes
        Sub PlaceOrder(Order As IOrder)
        ReadOnly Property PremiumChartsDownloadURL As String
        ReadOnly Property PremiumChartsLogin As String
        ReadOnly Property PremiumChartsPassword As String
        ReadOnly Property PricingServers As String()
        Sub QuoteCancel(ClientOrdersID As Guid)
        Sub QuoteRequest(orders As IOrders)
        Sub QuoteRequest(orders As IOrders, QuoteRequestOptions As Hashtable)
        Event QuoteRequestStatus As QuoteRequestStatusEventHandler
        Event QuoteResponse As QuoteResponseEventHandler
        Sub RecordEvent(ScreenName As String, Category As String, Action As String, Label As String, Value As Integer)
        Sub RecordException(ScreenName As String, exMessage As String, Fatal As Boolean)
        Sub RecordScreenView(ScreenName As String, Width As Integer, Height As Integer)
        Sub RecordTiming(ScreenName As String, Category As String, Variable As String, Label As String, Time_ms As Integer)
        Sub RecordTiming(ScreenName As String, Category As String, Variable As String, Label As String, dateStart As Date, dateEnd As Date)
        Sub RefreshSession()
        ReadOnly Property RemotingClient As IBTRemotingClient
        ReadOnly Property ReportCategories As IReportCategoryCollection
        Function ServerDateTime() As Date
        ReadOnly Property ServerVersion As String
        ReadOnly Property SessionID As String
        Sub SetLocale(Language As String, Country As String)
        ReadOnly Property SiteName As String
        ReadOnly Property SiteURL As String
        ReadOnly Property SupportedLocales As IBridgeTraderLocale()
        Function TabURL(tab_id As Integer) As String
        Property Timeout As Integer
        Property TimeoutReports As Integer
        ReadOnly Property TraderType As BridgeTraderTraderTypes
        ReadOnly Property UseExchangeRate As Boolean
        ReadOnly Property UserID As String
    End Interface

    Public Interface IBridgeTraderLocale
        Property Country As String
        Property Language As String
    End Interface

    Public Interface IBridgeTraderPerson
        ReadOnly Property Broker As String
        ReadOnly Property Clerk As String
        ReadOnly Property Email As String
        ReadOnly Property Fee As Double
        ReadOnly Property FirstName As String
        ReadOnly Property LastName As String
        ReadOnly Property MiddleName As String
        ReadOnly Property OfficeNumber As String
        ReadOnly Property PersonLevel As Integer
        ReadOnly Property PersonNumber As String
        ReadOnly Property PersonType As BridgeTraderPersonTypes
        ReadOnly Property Suffix As String
        ReadOnly Property Title As String
    End Interface

    Public Interface IBTAccounts
        Inherits IDisposable
        Function GetAccount(accountNumber As String) As IBTAccount
    End Interface

    ''' <summary>
    ''' One account: its positions, balances and summaries; Update is raised after a reload.
    ''' </summary>
    Public Interface IBTAccount
        ReadOnly Property AccountNumber As String
        Function Balances() As ArrayList
        Function OpenPositions() As ArrayList
        Function GroupPositions() As ArrayList
        Function ClosedCancelledPositions(anchorDate As Date, coverage As BridgeTraderReportCoverages) As ArrayList
        ReadOnly Property SpotSummaries As List(Of IBTAccountProductSummary)
        Function OpenPosition(orderNumber As Long) As IBTOpenPosition
        Function OpenPositionByPositionNumber(positionNumber As Long) As IBTOpenPosition
        Function OpenPositionByGroupOrderNumber(groupOrderNumber As Long, accountNumber As String) As IBTOpenPosition
        Sub Reload()
        Event Update(e As accountUpdateEventArgs)
    End Interface

    Public Interface IBTAccountBalanceInfo
        ReadOnly Property AccountNumber As String
        ReadOnly Property BaseCurrency As String
        ReadOnly Property BalanceAdjustment As Double
        ReadOnly Property CashExcess As Double
        ReadOnly Property CreditLine As Double
        ReadOnly Property EndBalance As Double
        ReadOnly Property InitialMargin As Double
        ReadOnly Property LiquidityAdjustment As Double
        ReadOnly Property MarginAdjustment As Double
        ReadOnly Property Multiplier As Double
        Function ContainsProduct(Product As String) As Boolean
        Function ExportXMLNode(xmlDoc As XmlDocument) As XmlNode
        Function GetCurrentLiquidityInfo() As IAccountLiquidityInfo
    End Interface

    Public Interface IAccountLiquidityInfo
        ReadOnly Property DayCashPNL As Double
        ReadOnly Property OptionValue As Double
        ReadOnly Property NetLiquidity As Double
        ReadOnly Property MarginPercent As Double
        ReadOnly Property MarginUtilizationPercent As Double
        ReadOnly Property MarginPercentApplicable As Boolean
        ReadOnly Property InMarginDeficit As Boolean
        ReadOnly Property InMaintMarginDeficit As Boolean
    End Interface

    ''' <summary>
    ''' Totals and averages of an account's positions in one product.
    ''' </summary>
    Public Interface IBTAccountProductSummary
        ReadOnly Property Product As String
        ReadOnly Property BaseCurrency As String
        ReadOnly Property TransactionType As BridgeTraderTxnTypes
        ReadOnly Property AverageBuy As Double
        ReadOnly Property AverageDaysToExpire As Double
        ReadOnly Property AverageOffsetVolatility As Double
        ReadOnly Property AverageSell As Double
        ReadOnly Property AverageStrike As Double
        ReadOnly Property NetAverageFill As Double
        ReadOnly Property NetCost As Double
        ReadOnly Property NetOffsetPremium As Double
        ReadOnly Property NetOpenPremium As Double
        ReadOnly Property NetPNL As Double
        ReadOnly Property NetPNLBuy As Double
        ReadOnly Property NetPNLSell As Double
        ReadOnly Property NetPremium As Double
        ReadOnly Property NetPremiumBuy As Double
        ReadOnly Property NetPremiumSell As Double
        ReadOnly Property NetQuantity As Double
        ReadOnly Property NetTotalQuantity As Double
        ReadOnly Property NetUnrealizedValue As Double
        ReadOnly Property OffsetExchangeRate As Double
        ReadOnly Property Quantity As Double
        ReadOnly Property QuantityBuy As Double
        ReadOnly Property QuantitySell As Double
        ReadOnly Property TotalOffsetPremium As Double
        ReadOnly Property TotalOffsetPremiumBuy As Double
        ReadOnly Property TotalOffsetPremiumSell As Double
        ReadOnly Property TotalOpenCost As Double
        ReadOnly Property TotalOpenCostBuy As Double
        ReadOnly Property TotalOpenCostSell As Double
        ReadOnly Property TotalOpenPremium As Double
        ReadOnly Property TotalOpenPremiumBuy As Double
        ReadOnly Property TotalOpenPremiumSell As Double
        ReadOnly Property TotalQuantity As Double
        ReadOnly Property TotalQuantityBuy As Double
        ReadOnly Property TotalQuantitySell As Double
        ReadOnly Property TotalUnrealizedValueBuy As Double
        ReadOnly Property TotalUnrealizedValueSell As Double
        Function AverageGreek(greekType As GreekValueTypes) As Double
        Function TotalGreek(greekType As GreekValueTypes) As Double
    End Interface

    ''' <summary>
    ''' A position (or order) of an account as the server reports it.
    ''' </summary>
    Public Interface IBTPosition
        ReadOnly Property AccountNumber As String
        ReadOnly Property Product As String
        ReadOnly Property BaseCurrency As String
        Property OrderNumber As Long
        ReadOnly Property GroupOrderNumber As Long
        Property Quantity As Long
        Property StopQuantityAvailable As Long
        Property LimitQuantityAvailable As Long
        ReadOnly Property ContractSize As Double
        ReadOnly Property Filled As Double
        ReadOnly Property Strike As Double
        ReadOnly Property OpenExchangeRate As Double
        ReadOnly Property Cost As Double
        ReadOnly Property PnL As Double
        ReadOnly Property RequestedPrice As Double?
        ReadOnly Property OrderDate As Date
        ReadOnly Property ExpirationDate As Date
        ReadOnly Property ClientOrderID As String
        ReadOnly Property CashRoundingLength As Integer
        ReadOnly Property CloseExchangeRate As Double
        ReadOnly Property Fees As Double
        ReadOnly Property OpenFilled As Double
        ReadOnly Property isCancelled As Boolean
        ReadOnly Property TransactionType As BridgeTraderTxnTypes
        ReadOnly Property Book As BridgeTraderBookType
        ReadOnly Property isBuy As Boolean
        ReadOnly Property isSell As Boolean
        ReadOnly Property isOpen As Boolean
        ReadOnly Property isClose As Boolean
        ReadOnly Property isSpot As Boolean
        ReadOnly Property isOption As Boolean
        ReadOnly Property isPut As Boolean
        ReadOnly Property isCall As Boolean
        ReadOnly Property isFilled As Boolean
    End Interface

    Public Interface IBTOpenPosition
        Inherits IBTPosition
        ReadOnly Property PositionNumber As Long
        ReadOnly Property OrderType As BridgeTraderOrderType
        ReadOnly Property TimeInForce As BridgeTraderTimeInForce
        ReadOnly Property isPending As Boolean
        ReadOnly Property Net As Double
        ReadOnly Property Ask As Double
        ReadOnly Property Bid As Double
        ReadOnly Property Change As Double
        ReadOnly Property DayCashPnL As Double
        ReadOnly Property Offset As Double
        ReadOnly Property Value As Double
        Property RolloverContribution As Double
        Function DaysToExpire() As Double
        Function OffsetExchangeRate() As Double
        Function OffsetVolatility() As Double
        Function GreekData(greekType As GreekValueTypes) As Double
        Function HypotheticalGreekData(greekType As GreekValueTypes, OptionQuote As IOptionQuote) As Double
        Function HypotheticalPnL(OffsetValue As Double) As Double
        Function HypotheticalValue(OffsetValue As Double) As Double
    End Interface

    Public Interface IAccountInfoList
        Function GetAccounts() As Hashtable
    End Interface

    ''' <summary>
    ''' Per-account settings the server sends, with their validity ranges.
    ''' </summary>
    Public Interface IConfiguration
        Function GetAccountInfo(person_number As Integer) As accountInfoStruct
        Function GetConfiguration(person_number As Integer, symbol As String, category As String, tag As String) As String
        Function GetConfigurationArrayList(person_number As Integer, symbol As String, category As String, tag As String, defaultValue As String) As ArrayList
        Function GetConfigurationDouble(person_number As Integer, symbol As String, category As String, tag As String, defaultValue As Double) As Double
        Function GetConfigurationDouble(person_number As Integer, symbol As String, category As String, tag As String, defaultValue As Double, effectiveDate As Date) As Double
        Function GetConfigurationInt(person_number As Integer, symbol As String, category As String, tag As String, defaultValue As Integer) As Integer
        Function GetConfigurationString(person_number As Integer, symbol As String, category As String, tag As String, defaultValue As String) As String
        Function GetConfigurationString(person_number As Integer, symbol As String, category As String, tag As String, defaultValue As String, effectiveDate As Date) As String
        ReadOnly Property MaxEntryDate As Date
    End Interface

    Public Interface ILiquidityProviders
        Function GetLiquidityProviders() As Hashtable
        Function LiquidityProvider(lpID As Integer) As lpRowStruct
    End Interface

    Public Interface ISpreads
        Function ExportSingleXML(AccountNumber As String) As String
        Function OptionAskIncrement(AccountNumber As String, Symbol As String) As Double
        Function OptionBidIncrement(AccountNumber As String, Symbol As String) As Double
        Function SpotAskIncrement(AccountNumber As String, Symbol As String) As Double
        Function SpotBidIncrement(AccountNumber As String, Symbol As String) As Double
    End Interface

    ''' <summary>
    ''' What the client of the trading server's remoting link offers.
    ''' </summary>
    Public Interface IBridgeTraderClient
        Inherits IAccountInfoList
        Function Configuration() As IConfiguration
        ReadOnly Property DealFlowSubscribed As Boolean
        Sub ExecuteAsync(Orders As IOrders)
        Function GetConfiguration(AccountNumber As Integer, Symbol As String, Category As String, Tag As String) As String
        ReadOnly Property LPs As ILiquidityProviders
        Function LiquidityProviders() As Hashtable
        Function LoadLiquidityProviders(LPData As String) As Boolean
        Function RunReport(reportName As String, personNumber As String, referenceDate As String, dateCoverage As String, reportFormat As BridgeTraderReportFormats) As String
        Sub SubscribeDealFlow(settings As Hashtable)
        Sub UnsubscribeDealFlow()
    End Interface

    ''' <summary>
    ''' What the trading server pushes, as events of the client.
    ''' </summary>
    Public Interface IBTNotifications
        Event DealCreated As DealCreatedEventHandler
        Event PersonMarginUpdate As PersonMarginUpdateEventHandler
        Event OpenPositionsUpdated As OpenPositionsUpdatedEventHandler
        Event ServerEvent As ServerEventHandler
        Event LPConfigurationEvent As LPConfigurationEventHandler
        Event AccountUpdateEvent As AccountUpdateEventHandler
        Event ConfigurationEvent As ConfigurationEventHandler
        Event SpreadsEvent As SpreadsEventHandler
    End Interface

    Public Interface IBTRemotingClient
        Inherits IBridgeTraderClient, IBTNotifications
        ReadOnly Property ConfigurationLoaded As Boolean
        Function Spreads() As ISpreads
    End Interface

    ''' <summary>
    ''' The trading server's remoting object, as its clients call it.
    ''' </summary>
    Public Interface IBTRemotingServer
        Inherits FxBRemotingClient.IFxBRemotingServer
        Sub AttachClient(SessionID As String, ClientCallbackName As String)
        Sub AttachClient(SessionID As String, ClientCallbackName As String, ConnectionData As Hashtable)
        Function RunReport(SessionID As String, reportName As String, personNumber As String, referenceDate As String, dateCoverage As String, reportFormat As BridgeTraderReportFormats) As String
        Function RunReportAsync(SessionID As String, reportName As String, personNumber As String, referenceDate As String, dateCoverage As String, reportFormat As BridgeTraderReportFormats) As String
        Sub SubscribeDealFlow(settings As Hashtable)
        Sub SubscribeDealFlow(SessionID As String, settings As Hashtable)
        Sub UnsubscribeDealFlow()
        Sub UnsubscribeDealFlow(SessionID As String)
        Function DealFlowSubscribed(SessionID As String) As Boolean
        Sub SendInstruction(SessionID As String, Instruction As Hashtable)
        Sub ExecuteAsync(SessionID As String, serializedOrders As String)
        Sub QuoteRequest(SessionID As String, serializedOrders As String, settings As Hashtable)
        Sub QuoteCancel(SessionID As String, quoteId As Guid)
        Sub ReportStats(SessionID As String, serializedStats As String)
    End Interface

    Public Interface IReport
        ReadOnly Property AllowEnterPersonNumber As Boolean
        Function DateCoverageAvailable(reportCoverage As BridgeTraderReportCoverages) As Boolean
        ReadOnly Property DefaultPersonNumber As String
        Function GetQueryString(reportCoverage As BridgeTraderReportCoverages, personNumber As String, dateRequested As Date) As String
        Function GetReportResults(reportCoverage As BridgeTraderReportCoverages, personNumber As String, dateRequested As Date) As String
        ReadOnly Property Hidden As Boolean
        ReadOnly Property ID As String
        ReadOnly Property Name As String
        ReadOnly Property ServletTarget As String
    End Interface

    Public Interface IReportCategory
        ReadOnly Property Hidden As Boolean
        ReadOnly Property ID As String
        ReadOnly Property Name As String
        ReadOnly Property Reports As IReportCollection
    End Interface

    Public Interface IReportCategoryCollection
        Function Count() As Integer
        ReadOnly Property Item(Index As Object) As IReportCategory
    End Interface

    Public Interface IReportCollection
        Function Count() As Integer
        ReadOnly Property Item(Index As Object) As IReport
    End Interface

End Namespace
