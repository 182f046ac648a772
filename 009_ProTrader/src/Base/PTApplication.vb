Imports System.Globalization
Imports BridgeTrader.BridgeTraderLink
Imports BridgeTraderInterfaces
Imports EvtaTro.Tools.Common.Data
Imports EvtaTro.Tools.Common.Services.EvtaTroTrader
Imports FxBPrices
Imports FxBPricesInterfaces
Imports Microsoft.Web.WebView2.Core

Namespace Base

    ''' <summary>
    ''' The program's facade over the trading server and the prices: the log-in (002's
    ''' CBridgeTrader), the user's accounts and permissions, and the company prices of the user's
    ''' account for each symbol (001's CPricesRemote), with the events the screens follow. Calls
    ''' that reach the server announce their traffic through PTInternet.
    ''' </summary>
    Public Class PTApplication
        Implements IDisposable

        ''' <summary>Prices of one symbol are announced at most this often, unless ThrottleRemove lifts it.</summary>
        Private Shared ReadOnly DefaultThrottle As TimeSpan = TimeSpan.FromMilliseconds(500)

        Public Event OnConfigurationUpdate()
        Public Event OnLPConfigurationUpdate()
        Public Event OnAccountInfoUpdate()
        ''' <summary>A symbol's company prices moved (the server pushed a new price).</summary>
        Public Event OnApplicationUpdatePrice(ByRef companyPrice As ICompanyPrices)
        ''' <summary>The server's configuration or spreads changed, which may change the symbol's prices.</summary>
        Public Event OnApplicationUpdateSettings(ByRef companyPrice As ICompanyPrices)
        ''' <summary>During the log-in: one symbol's prices are ready; increment is its share of 100.</summary>
        Public Event OnPriceInitializationProgress(ByVal caption As String, ByVal increment As Integer)

        Private WithEvents mBridgeTrader As CBridgeTrader
        Private WithEvents mRemotingClient As BTRemotingClient
        Private WithEvents mPrices As CPricesRemote
        Private ReadOnly mSymbols As New List(Of String)
        Private ReadOnly mLastAnnounced As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mUnthrottled As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>True from a successful log-in until the log-off.</summary>
        Public running As Boolean
        Public companySymbols As New List(Of Models.PTListItem(Of String))
        Public PendingSubscribeCount As Integer

        Public ReadOnly Property bridgeTrader As IBridgeTrader
            Get
                Return mBridgeTrader
            End Get
        End Property

        ''' <summary>
        ''' The trading link's remoting client (002's BTRemotingClient), untyped: the screens cast it
        ''' or call its members late bound, such as its CConfiguration's GetConfigurationDisplay.
        ''' </summary>
        Public ReadOnly Property BTRemotingClient As Object
            Get
                Return bridgeTrader.RemotingClient
            End Get
        End Property

        Public ReadOnly Property ApplicationName As String
            Get
                Return Windows.Forms.Application.ProductName
            End Get
        End Property

        Public ReadOnly Property Copyright As String
            Get
                Return FileVersionInfo.GetVersionInfo(GetType(PTApplication).Assembly.Location).LegalCopyright
            End Get
        End Property

#Region "Log-in"

        ''' <summary>
        ''' Logs in to the trading site of the program's settings, connects to the pricing server
        ''' of the log-in reply and readies the company prices of every symbol. A refused log-in
        ''' throws with the server's message and leaves the application logged off.
        ''' </summary>
        Public Sub Login(ByVal userName As String, ByVal password As String)
            Logoff()
            mBridgeTrader = New CBridgeTrader(New CFXCalendar(True))
            PTInternet.RaiseOnBeforeGetURL()
            Try
                bridgeTrader.Login(ApplicationName, userName, password)
                mRemotingClient = DirectCast(bridgeTrader.RemotingClient, BTRemotingClient)
                mPrices = DirectCast(bridgeTrader.ConfigureFxBRemote(), CPricesRemote)
            Catch
                mBridgeTrader.Dispose()
                mBridgeTrader = Nothing
                Throw
            Finally
                PTInternet.RaiseOnAfterGetURL()
            End Try
            PTUser.currentUser = NewUser()
            LoadSymbols()
            running = True
        End Sub

        ''' <summary>The user and what the log-in reply lets them do.</summary>
        Private Function NewUser() As PTUser
            Dim bt As IBridgeTrader = bridgeTrader
            Dim personType As BridgeTraderPersonTypes = bt.PersonType
            Return New PTUser With {
                .ID = bt.UserID,
                .traderType = bt.TraderType,
                .isDealer = bt.IsDealer,
                .AllowCashTrading = bt.CanTradeCash,
                .AllowOptionTrading = bt.CanTradeOptions,
                .isAdmin = personType = BridgeTraderPersonTypes.BridgeTraderAdmin,
                .isAdminEmployee = personType = BridgeTraderPersonTypes.CallCenterRep,
                .isOffice = personType = BridgeTraderPersonTypes.Advisor OrElse personType = BridgeTraderPersonTypes.MultiFirmRep,
                .isOfficeEmployee = personType = BridgeTraderPersonTypes.tbrptClerk OrElse personType = BridgeTraderPersonTypes.tbrptTellerAgent,
                .isCustomer = personType = BridgeTraderPersonTypes.ForeignExchangeTraderCustomer OrElse personType = BridgeTraderPersonTypes.ThirtyForexCustomer}
        End Function

        ''' <summary>The pricing server's symbols, each with the company prices of the user's account.</summary>
        Private Sub LoadSymbols()
            Dim symbols As ISymbolCollection = mPrices.GetAllSymbols()
            Models.Application.ApplicationModel.SymbolsCompany = symbols
            mSymbols.Clear()
            companySymbols.Clear()
            PendingSubscribeCount = symbols.Count
            For i As Integer = 1 To symbols.Count
                Dim symbol As ISymbol = symbols(i)
                mSymbols.Add(symbol.Symbol)
                companySymbols.Add(New Models.PTListItem(Of String)(symbol.Symbol, symbol.SymbolLongName))
                GetCurrentPrice(symbol.Symbol)
                PendingSubscribeCount -= 1
                RaiseEvent OnPriceInitializationProgress(symbol.SymbolLongName, 100 \ symbols.Count)
            Next
        End Sub

        ''' <summary>Logs off the trading server; nothing happens when no one is logged in.</summary>
        Public Sub Logoff()
            running = False
            If mBridgeTrader Is Nothing Then Return
            mPrices = Nothing
            mRemotingClient = Nothing
            PTInternet.RaiseOnBeforeGetURL()
            Try
                bridgeTrader.Logout()
            Finally
                PTInternet.RaiseOnAfterGetURL()
                mBridgeTrader = Nothing
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Logoff()
        End Sub

#End Region

#Region "Accounts and permissions"

        ''' <summary>The accounts the server listed for the user, by person number.</summary>
        Public ReadOnly Property CurrentAccountList As Dictionary(Of Integer, accountInfoStruct)
            Get
                Dim list As New Dictionary(Of Integer, accountInfoStruct)
                If mBridgeTrader Is Nothing Then Return list
                Dim accounts As Hashtable = mRemotingClient.GetAccounts()
                SyncLock accounts.SyncRoot
                    For Each entry As DictionaryEntry In accounts
                        list(CInt(entry.Key)) = CType(entry.Value, accountInfoStruct)
                    Next
                End SyncLock
                Return list
            End Get
        End Property

        Public ReadOnly Property BaseCurrency As String
            Get
                Return bridgeTrader.BaseCurrency
            End Get
        End Property

        Public ReadOnly Property QuantityLimit As Integer
            Get
                Return bridgeTrader.MaxOrderQuantity
            End Get
        End Property

        Public ReadOnly Property maxCommission As Double
            Get
                Return bridgeTrader.MaxCommission
            End Get
        End Property

        Public ReadOnly Property siteName As String
            Get
                Return bridgeTrader.SiteName
            End Get
        End Property

        Public ReadOnly Property DisableOpenSellOptions As Boolean
            Get
                Return bridgeTrader.DisableOpenSellOptions
            End Get
        End Property

        Public Function CanViewPremiumCharts() As Boolean
            Return bridgeTrader.CanViewPremiumCharts
        End Function

        Public Function CanGroupTrade() As Boolean
            Return bridgeTrader.CanGroupTrade
        End Function

        Public Function GroupNumber() As Integer
            Return bridgeTrader.GroupNumber
        End Function

        ''' <summary>Option prices are shown as volatilities.</summary>
        Public ReadOnly Property PriceInVol As Boolean
            Get
                Return UserSetting("PriceInVol")
            End Get
        End Property

        Public ReadOnly Property ShowClientOrderID As Boolean
            Get
                Return UserSetting("ShowClientOrderID")
            End Get
        End Property

        Public ReadOnly Property ShowOptionMap As Boolean
            Get
                Return UserSetting("ShowOptionMap")
            End Get
        End Property

        ''' <summary>Grouped positions open one ticket with all their legs.</summary>
        Public ReadOnly Property UseMultiLegTicket As Boolean
            Get
                Return UserSetting("UseMultiLegTicket")
            End Get
        End Property

        ''' <summary>Whether the user may open the FX tool: the server's switch Show and the tool's name (ShowRiskManager).</summary>
        Public Function FXToolTypeVisible(ByVal toolType As Forms.PTFormFXTools.FXToolTypes) As Boolean
            Return UserSetting("Show" & toolType.ToString())
        End Function

        ''' <summary>The program's switches in the server's configuration of the user (category ProTrader): 1 is on.</summary>
        Private Function UserSetting(ByVal tag As String) As Boolean
            Return mRemotingClient.Configuration().GetConfigurationInt(UserNumber(), "", SettingsCategory, tag, 0) <> 0
        End Function

        Private Const SettingsCategory As String = "ProTrader"

        Private Function UserNumber() As Integer
            Return CInt(bridgeTrader.UserID)
        End Function

        ''' <summary>The string table's key of a liquidity provider's kind of trade.</summary>
        Public Function getLPTxnTypeString(ByVal txnType As Integer) As String
            Return "label.lp.txn." & CType(txnType, BridgeTraderTxnTypes).ToString()
        End Function

#End Region

#Region "Culture and browser"

        ''' <summary>The culture of the program's language, for its date pickers.</summary>
        Public ReadOnly Property CurrentPTPCulture As CultureInfo
            Get
                Return CultureInfo.GetCultureInfo(Main.Main.Strings.language)
            End Get
        End Property

        Private mWV2Environment As CoreWebView2Environment

        ''' <summary>
        ''' The browser environment of the reports screen, made on its first use with its data in
        ''' the program's data folder; Nothing where no WebView2 browser can be made (under Mono,
        ''' which has no WebView2 runtime). Nothing asks for it before that screen.
        ''' </summary>
        Public ReadOnly Property WV2Environment As CoreWebView2Environment
            Get
                If mWV2Environment Is Nothing Then
                    Dim creating As Threading.Tasks.Task(Of CoreWebView2Environment) = CoreWebView2Environment.CreateAsync(Nothing, IO.Path.Combine(config.PTConfiguration.DataFolder, "WebView2"))
                    ' It is made on the window's thread, which keeps handling its messages meanwhile.
                    Do Until creating.IsCompleted
                        Windows.Forms.Application.DoEvents()
                        Threading.Thread.Sleep(10)
                    Loop
                    If creating.IsFaulted Then Return Nothing
                    mWV2Environment = creating.Result
                End If
                Return mWV2Environment
            End Get
        End Property

        ''' <summary>A report browser asks for the site's pages as the trading link does, with its user agent.</summary>
        Public Sub InitializeWebView2(ByVal browser As Microsoft.Web.WebView2.WinForms.WebView2)
            browser.CoreWebView2.Settings.UserAgent = mBridgeTrader.GetUserAgent()
        End Sub

        ''' <summary>The same for the stand-in that shows a report's text where no WebView2 browser can be made.</summary>
        Public Sub InitializeWebView2(ByVal browser As WebView2Text.TextWebView2)
            browser.UserAgent = mBridgeTrader.GetUserAgent()
        End Sub

#End Region

#Region "Time"

        ''' <summary>The trading server's clock.</summary>
        Public Function GetServerTime() As Date
            Return bridgeTrader.ServerDateTime()
        End Function

        ''' <summary>The first day of the pricing server's historic prices (the program's DatePricesBegan setting).</summary>
        Public ReadOnly Property DatePricesBegan As Date
            Get
                Return Date.Parse(Configuration.ConfigurationManager.AppSettings("DatePricesBegan"), CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>
        ''' The trading server as an FX tools window sees it: a service of its own, so that the
        ''' window's Execute reaches that window alone.
        ''' </summary>
        Public Function GetFxBTraderService() As IEvtaTroTraderService
            Return New TraderService(Me)
        End Function

        ''' <summary>The FX tools' view of the application: clock, accounts, symbols and prices.</summary>
        Private Class TraderService
            Implements IEvtaTroTraderService

            Private ReadOnly mApplication As PTApplication

            Public Sub New(ByVal application As PTApplication)
                mApplication = application
            End Sub

            ''' <summary>Raised with the program's orders made from a tool's orders.</summary>
            Public Event Execute As EventHandler Implements IEvtaTroTraderService.Execute

            Public Function GetServerTime() As Date Implements IEvtaTroTraderService.GetServerTime
                Return mApplication.GetServerTime()
            End Function

            Public Function GetServerToday() As Date Implements IEvtaTroTraderService.GetServerToday
                Return mApplication.GetServerTime().Date
            End Function

            Public Function GetAccounts() As IEnumerable(Of accountInfoStruct) Implements IEvtaTroTraderService.GetAccounts
                Return mApplication.CurrentAccountList.Values
            End Function

            Public Function GetAccount(ByVal personNumber As String) As IBTAccount Implements IEvtaTroTraderService.GetAccount
                Return mApplication.bridgeTrader.Accounts.GetAccount(personNumber)
            End Function

            Public Function GetSymbols() As IEnumerable(Of String) Implements IEvtaTroTraderService.GetSymbols
                Return mApplication.mSymbols.ToArray()
            End Function

            Public Function GetCurrentPrice(ByVal symbol As String) As ICompanyPrices Implements IEvtaTroTraderService.GetCurrentPrice
                Return mApplication.GetCurrentPrice(symbol)
            End Function

            Public Function GetContractSize(ByVal personNumber As String, ByVal symbol As String) As Long Implements IEvtaTroTraderService.GetContractSize
                Return mApplication.GetContractSize(personNumber, symbol)
            End Function

            ''' <summary>
            ''' The person's account as it would stand after the sell orders (bid) and after the buy
            ''' orders (ask), from the host's margin calculator; the user's own account when no
            ''' person is given.
            ''' </summary>
            Public Sub CalculateMargin(ByVal personNumber As String, ByVal sellOrders As Order(), ByVal buyOrders As Order(), ByRef bidBalanceInfo As IBTAccountBalanceInfo, ByRef askBalanceInfo As IBTAccountBalanceInfo) Implements IEvtaTroTraderService.CalculateMargin
                Dim account As String = If(String.IsNullOrEmpty(personNumber), mApplication.bridgeTrader.UserID, personNumber)
                Dim result As MarginOutputParameters = New MarginCalculatorExternalSynchronous().Calculate(New MarginInputParameters(
                    New ArrayList(sellOrders.Select(AddressOf ProgramOrder).ToArray()), New ArrayList(buyOrders.Select(AddressOf ProgramOrder).ToArray()),
                    mApplication.bridgeTrader.Accounts.GetAccount(account), account))
                bidBalanceInfo = result.bidBalanceInfo
                askBalanceInfo = result.askBalanceInfo
            End Sub

            ''' <summary>
            ''' The tool's orders as the program's market orders, for the tool's account or else the
            ''' user's own, handed on with Execute.
            ''' </summary>
            Public Sub ExecuteOrders(ByVal orders As Order()) Implements IEvtaTroTraderService.ExecuteOrders
                Dim programOrders As IOrders = New COrders
                For Each item As Order In orders
                    programOrders.Add(ProgramOrder(item))
                Next
                RaiseEvent Execute(programOrders, EventArgs.Empty)
            End Sub

            ''' <summary>A tool's order as the program's market order of the symbol's short name, as the ticket's (an option for a call or put, else spot), with a client order id of its own.</summary>
            Private Function ProgramOrder(ByVal item As Order) As IOrderOpen
                Dim order As IOrderOpen
                If item.Type = EvtaTro.Tools.Common.UI.Data.Types.Call OrElse item.Type = EvtaTro.Tools.Common.UI.Data.Types.Put Then
                    Dim optionOrder As IOrderOpenOption = New COrderOpenOption
                    optionOrder.OptionType = If(item.Type = EvtaTro.Tools.Common.UI.Data.Types.Call, BridgeTraderOptionType.Call, BridgeTraderOptionType.Put)
                    optionOrder.Strike = item.Strike
                    optionOrder.ExpireDate = item.Expiry
                    order = optionOrder
                Else
                    order = New COrderOpenSpot
                End If
                order.ClientOrderID = Guid.NewGuid().ToString()
                order.BuyIndicator = If(item.BuySell = EvtaTro.Tools.Common.UI.Data.BuySell.Buy, BridgeTraderBuyIndicator.Buy, BridgeTraderBuyIndicator.Sell)
                order.OrderType = BridgeTraderOrderType.MARKET
                order.Symbol = If(Models.Application.ApplicationModel.SymbolShortName(item.Symbol), item.Symbol)
                order.Quantity = item.Quantity
                order.PersonNumber = If(String.IsNullOrEmpty(item.PersonNumber), mApplication.bridgeTrader.UserID, item.PersonNumber)
                Return order
            End Function
        End Class

        Public Sub RecordTiming(ByVal screenName As String, ByVal category As String, ByVal variable As String, ByVal label As String, ByVal dateStart As Date, ByVal dateEnd As Date)
            If mBridgeTrader IsNot Nothing Then bridgeTrader.RecordTiming(screenName, category, variable, label, dateStart, dateEnd)
        End Sub

        ''' <summary>Tells the trading server which screen the user is working in, with its size.</summary>
        Public Sub RecordFormFocus(ByVal form As Forms.PTForm)
            If mBridgeTrader IsNot Nothing Then bridgeTrader.RecordScreenView(form.ScreenName, form.Width, form.Height)
        End Sub

#End Region

#Region "Prices"

        ''' <summary>
        ''' The company prices of the user's account for the symbol (given by either name; the
        ''' screens read it from their grids' long names), kept up to date by the pricing server.
        ''' </summary>
        Public Function GetCurrentPrice(ByVal symbol As String) As ICompanyPrices
            Return mPrices.AccountCompanyPrices(bridgeTrader.UserID, If(Models.Application.ApplicationModel.SymbolShortName(symbol), symbol))
        End Function

        ''' <summary>The pricing settings of the tenor's expiry.</summary>
        Public Function GetCurrentPricesSettings(ByVal companyPrice As ICompanyPrices, ByVal tenor As String) As IPricesSettings
            Return companyPrice.Settings.PricesSettings(tenor, GetServerTime())
        End Function

        ''' <summary>The option expiries of the symbol, Nothing when it has none.</summary>
        Public Function ExpiryList(ByVal symbol As String) As List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay))
            Return GetSymbolExpiries(GetCurrentPrice(symbol))
        End Function

        ''' <summary>
        ''' The expiries that the prices' settings hold, in date order, as tenors of days from the
        ''' server's today (30 days: "30D"); Nothing when the prices have no settings.
        ''' </summary>
        Public Function GetSymbolExpiries(ByVal companyPrice As ICompanyPrices) As List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay))
            If companyPrice Is Nothing OrElse companyPrice.Settings Is Nothing OrElse companyPrice.Settings.Count = 0 Then Return Nothing
            Dim symbol As ISymbol = companyPrice.Symbol
            Dim serverTime As Date = GetServerTime()
            Dim today As Date = serverTime.Date
            Dim result As New List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay))
            For Each days As Integer In companyPrice.Settings.Cast(Of IPricesSettings)().Select(Function(s) CInt((s.ExpirationDate.Date - today).TotalDays)).Where(Function(d) d > 0).Distinct().OrderBy(Function(d) d)
                Dim tenor As String = days & "D"
                Dim expiry As Date = companyPrice.Calendar.ExpiryDate(serverTime, tenor, symbol.CCY1, symbol.CCY2)
                Dim title As String = expiry.ToString("dd-MMM-yy", CultureInfo.InvariantCulture)
                Dim display As New Models.Application.ExpiryDisplay With {
                    .tenor = tenor, .expiryDate = expiry, .shortTitle = title, .unselectedDisplay = title,
                    .selectedDisplay = title & " (" & tenor & ")",
                    .detailString = expiry.ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture) & " (" & tenor & ")"}
                result.Add(New Models.PTListItem(Of Models.Application.ExpiryDisplay)(display, display.unselectedDisplay))
            Next
            Return result
        End Function

        ''' <summary>
        ''' The company prices of the user's account for the symbol as they stood at the date: the
        ''' pricing server's last price at or before it, with today's pricing settings; Nothing when
        ''' the server has no price of the symbol then.
        ''' </summary>
        Public Function GetHistoricPrice(ByVal symbol As String, ByVal priceDate As Date) As ICompanyPrices
            Dim prices As IPrices = mPrices.GetHistoricPrice(symbol, priceDate)
            If prices Is Nothing Then Return Nothing
            Dim collection As ICompanyPricesCollection = New CCompanyPricesCol(New HistoricRemote(mPrices), False)
            collection.ImportXml(New XElement("CompanyPricesCol", New XElement("CompanyPrices", New XAttribute("Account", bridgeTrader.UserID), New XAttribute("Symbol", symbol))).ToString())
            Dim historic As ICompanyPrices = collection.Item(1)
            historic.SettingsModels.ImportXML(GetCurrentPrice(symbol).SettingsModels.ExportXML())
            historic.Prices = prices
            Return historic
        End Function

        ''' <summary>The pricing server without its current prices, so that prices made on it keep the ones they are given.</summary>
        Private Class HistoricRemote
            Implements IFxBPricesRemote2

            Private ReadOnly mPrices As CPricesRemote

            Public Sub New(ByVal prices As CPricesRemote)
                mPrices = prices
            End Sub

            Public ReadOnly Property BridgeTraderLink As IBridgeTrader Implements IFxBPricesRemote2.BridgeTraderLink
                Get
                    Return mPrices.BridgeTraderLink
                End Get
            End Property

            Public ReadOnly Property Calendar As IFXCalendar Implements IFxBPricesRemote2.Calendar
                Get
                    Return mPrices.Calendar
                End Get
            End Property

            Public Function GetAllSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetAllSymbols
                Return mPrices.GetAllSymbols()
            End Function

            Public Function GetExchangeRate(ByVal symbol As String, ByVal baseCurrency As String, ByVal dateRequest As Date) As IPrices Implements IFxBPricesRemote2.GetExchangeRate
                Return mPrices.GetExchangeRate(symbol, baseCurrency, dateRequest)
            End Function
        End Class

        ''' <summary>The mid rate that turns amounts of the symbol's quote currency into the currency, now or at the date.</summary>
        Public Function GetExchangeRate(ByVal symbol As String, ByVal currency As String, ByVal rateDate As Date, ByVal historical As Boolean) As Double
            Dim rate As IPrices = mPrices.GetExchangeRate(symbol, currency, If(historical, rateDate, GetServerTime()))
            Return If(rate Is Nothing, 0, rate.PriceData(PriceValueTypes.Mid))
        End Function

        ''' <summary>The value in the currency of one pip on one contract of the symbol.</summary>
        Public Function GetPipValue(ByVal symbol As String, ByVal currency As String, ByVal rateDate As Date, ByVal historical As Boolean) As Double
            Dim pip As Double = Math.Pow(10, 1 - Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol))
            Return pip * ContractSize(symbol) * GetExchangeRate(symbol, currency, rateDate, historical)
        End Function

        ''' <summary>One contract of the symbol in units of its first currency (the settings' lot size), for the user's account.</summary>
        Public Function ContractSize(ByVal symbol As String) As Long
            Return GetContractSize(bridgeTrader.UserID, symbol)
        End Function

        Public Function GetContractSize(ByVal accountNumber As String, ByVal symbol As String) As Long
            Return CLng(mPrices.AccountCompanyPrices(accountNumber, symbol).Settings.GetSAMData(SAMDataValues.lotSizeShares))
        End Function

        ''' <summary>The order size of the user's trading defaults.</summary>
        Public Function GetDefaultLotSize() As Integer
            Return Main.Main.config.GetAccountInfo(PTUser.currentUser).tradingDefaults.orderSize
        End Function

        ''' <summary>The symbol's updates are announced as they come.</summary>
        Public Sub ThrottleRemove(ByVal symbol As String)
            SyncLock mUnthrottled
                mUnthrottled.Add(symbol)
            End SyncLock
        End Sub

        Public Sub ThrottleResetToDefault(ByVal symbol As String)
            SyncLock mUnthrottled
                mUnthrottled.Remove(symbol)
            End SyncLock
        End Sub

        ''' <summary>
        ''' A new price of a symbol the program follows: its company prices are announced, throttled,
        ''' as traffic of the program.
        ''' </summary>
        Private Sub Prices_PriceUpdated(ByVal symbol As String) Handles mPrices.PriceUpdated
            If Not running OrElse Not mSymbols.Contains(symbol) Then Return
            Dim now As Date = Date.UtcNow
            SyncLock mUnthrottled
                Dim last As Date
                If Not mUnthrottled.Contains(symbol) AndAlso mLastAnnounced.TryGetValue(symbol, last) AndAlso now - last < DefaultThrottle Then Return
                mLastAnnounced(symbol) = now
            End SyncLock
            PTInternet.RaiseOnBeforeGetURL()
            Try
                Dim companyPrice As ICompanyPrices = GetCurrentPrice(symbol)
                RaiseEvent OnApplicationUpdatePrice(companyPrice)
            Finally
                PTInternet.RaiseOnAfterGetURL()
            End Try
        End Sub

        Private Sub RemotingClient_ConfigurationEvent() Handles mRemotingClient.ConfigurationEvent
            RaiseEvent OnConfigurationUpdate()
            AnnounceSettings()
        End Sub

        Private Sub RemotingClient_SpreadsEvent() Handles mRemotingClient.SpreadsEvent
            AnnounceSettings()
        End Sub

        Private Sub AnnounceSettings()
            If Not running Then Return
            For Each symbol As String In mSymbols.ToArray()
                Dim companyPrice As ICompanyPrices = GetCurrentPrice(symbol)
                RaiseEvent OnApplicationUpdateSettings(companyPrice)
            Next
        End Sub

        Private Sub RemotingClient_LPConfigurationEvent() Handles mRemotingClient.LPConfigurationEvent
            RaiseEvent OnLPConfigurationUpdate()
        End Sub

        Private Sub RemotingClient_AccountUpdateEvent() Handles mRemotingClient.AccountUpdateEvent
            RaiseEvent OnAccountInfoUpdate()
        End Sub

#End Region

    End Class

End Namespace
