Imports System.Xml
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Namespace FxBPrices
    ''' <summary>
    ''' The prices, pricing-model settings and calendar of one account, for one symbol; an
    ''' account's own instance (no symbol) holds those of its symbols. Settings values come from
    ''' the trading server's configuration of the account (through the BridgeTrader link).
    ''' </summary>
    Partial Public Class CCompanyPrices
        Implements ICompanyPrices, IDisposable

        ''' <summary>The configuration category of the values these classes read under names of their own.</summary>
        Friend Const SettingsCategory As String = "FxBPrices"
        Private Const NodeName As String = "CompanyPrices"
        Private Const AccountAttribute As String = "Account"
        Private Const SymbolAttribute As String = "Symbol"

        Private _accountNumber As String
        Private _symbolName As String
        Private _exportOptions As ExportOptionValues
        Private _xmlFormat As FxBXMLFormat

        Public Sub New(ByVal remote As IFxBPricesRemote2, ByVal onlyExportSettingsGIDs As Boolean)
            _remote = remote
            _companies = New Dictionary(Of String, ICompanyPrices)
            _cacheStore = New CacheStore
            _accountState = New AccountState
            _settings = New CCompanySettingsCollection(Me)
            _settings.OnlyExportSettingsGIDs = onlyExportSettingsGIDs
            If remote Is Nothing Then Return
            Dim fxCalendar As CFXCalendar = TryCast(remote.Calendar, CFXCalendar)
            If fxCalendar IsNot Nothing Then AddHandler fxCalendar.FXDays.DaysReloaded, AddressOf FXDays_DaysReloaded
            Dim client As IBTRemotingClient = If(remote.BridgeTraderLink Is Nothing, Nothing, remote.BridgeTraderLink.RemotingClient)
            If client IsNot Nothing Then
                AddHandler client.ConfigurationEvent, AddressOf ConfigurationEventHandler
                AddHandler client.SpreadsEvent, AddressOf ReceiveSpreadsEventHandler
                AddHandler client.LPConfigurationEvent, AddressOf ReceiveLPConfigurationEventHandler
            End If
            _calendarLoaded = True
        End Sub

        Friend Property AccountNumber As String
            Get
                Return _accountNumber
            End Get
            Set(value As String)
                _accountNumber = value
            End Set
        End Property

        ''' <summary>
        ''' The company prices of this account for a symbol, made on first use with the settings
        ''' the pricing server holds for them and the account's values it hands on with them.
        ''' </summary>
        Friend Function SymbolPrices(ByVal symbolName As String) As CCompanyPrices
            SyncLock CType(_companies, ICollection).SyncRoot
                Dim result As ICompanyPrices = Nothing
                If Not _companies.TryGetValue(symbolName, result) Then
                    Dim child As New CCompanyPrices(_remote, _settings.OnlyExportSettingsGIDs) With {._accountNumber = _accountNumber, ._symbolName = symbolName}
                    Dim remote As CPricesRemote = TryCast(_remote, CPricesRemote)
                    If remote IsNot Nothing Then
                        child.SettingsModels.ImportXML(remote.CompanySettings(_accountNumber, symbolName))
                        For Each value As KeyValuePair(Of SAMDataValues, Double) In remote.AccountValues(_accountNumber, symbolName)
                            For Each model As ICompanySettings In child.SettingsModels
                                model.setSAMData(value.Key, value.Value)
                            Next
                        Next
                    End If
                    result = child
                    _companies(symbolName) = child
                End If
                Return CType(result, CCompanyPrices)
            End SyncLock
        End Function

#Region "ICompanyPrices"

        Public ReadOnly Property Calendar As IFXCalendar Implements ICompanyPrices.Calendar
            Get
                Return If(_remote Is Nothing, Nothing, _remote.Calendar)
            End Get
        End Property

        ''' <summary>The symbol's current prices from the pricing server, or those last set.</summary>
        Public Property Prices As IPrices Implements ICompanyPrices.Prices
            Get
                Dim rates As IExchangeRate = TryCast(_remote, IExchangeRate)
                If rates IsNot Nothing AndAlso Not String.IsNullOrEmpty(_symbolName) Then
                    Dim current As IPrices = rates.GetCurrentPrice(_symbolName)
                    If current IsNot Nothing Then _priceProvider = current
                End If
                Return _priceProvider
            End Get
            Set(value As IPrices)
                _priceProvider = value
            End Set
        End Property

        ''' <summary>The model of the first settings feed, the one options are priced with.</summary>
        Public ReadOnly Property Settings As ICompanySettings Implements ICompanyPrices.Settings
            Get
                Dim feeds As List(Of Integer) = BestSettingsFeedsList
                If feeds.Count = 0 Then Return Nothing
                Return _settings(SettingsFeeds(feeds(0))(PriceValueTypes.FeedUsed))
            End Get
        End Property

        Public ReadOnly Property SettingsModels As ICompanySettingsCollection Implements ICompanyPrices.SettingsModels
            Get
                Return _settings
            End Get
        End Property

        Public ReadOnly Property Symbol As ISymbol Implements ICompanyPrices.Symbol
            Get
                If _remote Is Nothing OrElse String.IsNullOrEmpty(_symbolName) Then Return Nothing
                Return _remote.GetAllSymbols()(_symbolName)
            End Get
        End Property

        Public Property ExportOptions As ExportOptionValues Implements ICompanyPrices.ExportOptions
            Get
                Return _exportOptions
            End Get
            Set(value As ExportOptionValues)
                _exportOptions = value
            End Set
        End Property

        Public Property XMLFormat As FxBXMLFormat Implements ICompanyPrices.XMLFormat
            Get
                Return _xmlFormat
            End Get
            Set(value As FxBXMLFormat)
                _xmlFormat = value
            End Set
        End Property

#End Region

#Region "Settings"

        ''' <summary>
        ''' The settings entry of the option's expiry (see ICompanySettings.PricesSettings), kept for
        ''' the option until its expiry changes or the day of effectiveDate ends.
        ''' </summary>
        Default Friend ReadOnly Property SettingsEntry(ByVal context As COptionQuote.OptionContext2, ByVal effectiveDate As Date) As PriceSettingsEntry
            Get
                If Not context.ExpiryDate.HasValue Then Return Nothing
                SyncLock _accountState.SyncRoot
                    Dim entry As PriceSettingsEntry = Nothing
                    If _accountState.EntriesByQuote.TryGetValue(context, entry) AndAlso entry.Settings.ExpirationDate.Date = context.ExpiryDate.Value.Date _
                        AndAlso effectiveDate >= entry.StartTime AndAlso effectiveDate < entry.EndTime Then
                        entry.LastUpdatedUtc = Date.UtcNow
                        Return entry
                    End If
                    Dim model As ICompanySettings = Settings
                    Dim found As IPricesSettings = If(model Is Nothing, Nothing, model.PricesSettings(context.ExpiryDate.Value))
                    If found Is Nothing Then Return Nothing
                    entry = New PriceSettingsEntry With {.Settings = found, .StartTime = effectiveDate.Date, .EndTime = effectiveDate.Date.AddDays(1), .LastUpdatedUtc = Date.UtcNow}
                    _accountState.EntriesByQuote(context) = entry
                    Return entry
                End SyncLock
            End Get
        End Property

        ''' <summary>The feed of an id (one instance per id).</summary>
        Friend Function SettingsFeeds(ByVal feedId As Integer) As OptionFeedInfo
            SyncLock _cacheStore.SyncRoot
                Dim feed As OptionFeedInfo = Nothing
                If Not _cacheStore.FeedInfoById.TryGetValue(feedId, feed) Then
                    feed = New OptionFeedInfo(feedId)
                    _cacheStore.FeedInfoById(feedId) = feed
                End If
                Return feed
            End SyncLock
        End Function

        ''' <summary>The feeds that have a settings model, by model number (a new list each time).</summary>
        Friend ReadOnly Property BestSettingsFeedsList As List(Of Integer)
            Get
                Return _settings.ModelNumbers.Where(Function(m) SettingsFeeds(m).Type <> FeedTypes.off).ToList()
            End Get
        End Property

        ''' <summary>Those of the given feed ids whose model is among the settings.</summary>
        Friend Function GetFilteredSettingsFeeds(ByVal feeds As ArrayList) As List(Of Integer)
            Dim models As Integer() = _settings.ModelNumbers
            Return feeds.Cast(Of Integer)().Where(Function(f) models.Contains(SettingsFeeds(f)(PriceValueTypes.FeedUsed))).ToList()
        End Function

        Friend ReadOnly Property MaxVolatilityMultipleOfAtm As Double
            Get
                Return GetSettingValue(SettingsCategory, "MaxVolatilityMultipleOfAtm", Double.MaxValue, Date.UtcNow)
            End Get
        End Property

        Private Function Configuration() As IConfiguration
            If _remote Is Nothing OrElse _remote.BridgeTraderLink Is Nothing OrElse _remote.BridgeTraderLink.RemotingClient Is Nothing Then Return Nothing
            Return _remote.BridgeTraderLink.RemotingClient.Configuration()
        End Function

        Private Shared Function PersonNumber(ByVal account As String) As Integer
            Dim result As Integer
            Integer.TryParse(account, result)
            Return result
        End Function

        ''' <summary>A value of the account's configuration for the symbol, or defaultValue.</summary>
        Friend Function GetSettingValue(ByVal category As String, ByVal tag As String, ByVal defaultValue As Double, ByVal effectiveDate As Date) As Double
            Dim config As IConfiguration = Configuration()
            If config Is Nothing Then Return defaultValue
            Return config.GetConfigurationDouble(PersonNumber(_accountNumber), _symbolName, category, tag, defaultValue, effectiveDate)
        End Function

        Friend Function GetSettingList(ByVal category As String, ByVal tag As String, ByVal defaultValue As String) As ArrayList
            Dim config As IConfiguration = Configuration()
            If config Is Nothing Then Return Nothing
            Return config.GetConfigurationArrayList(PersonNumber(_accountNumber), _symbolName, category, tag, defaultValue)
        End Function

        ''' <summary>A value the account's configuration holds for a liquidity provider (tag lpId).</summary>
        Friend Function GetLiquidityProviderSetting(ByVal symbolName As String, ByVal symbol As ISymbol, ByVal category As String, ByVal lpId As String, ByVal defaultValue As Double, ByVal effectiveDate As Date) As Double
            Dim config As IConfiguration = Configuration()
            If config Is Nothing Then Return defaultValue
            Return config.GetConfigurationDouble(PersonNumber(_accountNumber), symbolName, category, lpId, defaultValue, effectiveDate)
        End Function

        ''' <summary>A value of the managed (SAM) account gid.</summary>
        Friend Function GetManageableValue(ByVal gid As String, ByVal symbol As ISymbol, ByVal category As String, ByVal tag As String, ByVal defaultValue As Double, ByVal effectiveDate As Date) As Double
            Dim config As IConfiguration = Configuration()
            If config Is Nothing Then Return defaultValue
            Return config.GetConfigurationDouble(PersonNumber(gid), If(symbol Is Nothing, _symbolName, symbol.Symbol), category, tag, defaultValue, effectiveDate)
        End Function

        Friend Function GetManageableFlag(ByVal gid As String, ByVal symbol As ISymbol, ByVal category As String, ByVal tag As String, ByVal defaultValue As Integer) As Integer
            Dim config As IConfiguration = Configuration()
            If config Is Nothing Then Return defaultValue
            Return config.GetConfigurationInt(PersonNumber(gid), If(symbol Is Nothing, _symbolName, symbol.Symbol), category, tag, defaultValue)
        End Function

        Friend Function TryGetDefaultSymbol(ByRef symbolName As String, ByRef symbol As ISymbol, ByVal throwOnFailure As Boolean) As Boolean
            symbolName = _symbolName
            symbol = Me.Symbol
            If symbol Is Nothing AndAlso throwOnFailure Then Throw New Exception("The company prices of account " & _accountNumber & " have no symbol")
            Return symbol IsNot Nothing
        End Function

        ''' <summary>The managed (SAM) account gid of the settings, and the symbol.</summary>
        Friend Function TryGetSamGid(ByRef gid As String, ByRef symbol As ISymbol, ByVal throwOnFailure As Boolean) As Boolean
            Dim model As ICompanySettings = Settings
            gid = If(model Is Nothing, Nothing, model.SamGID)
            symbol = Me.Symbol
            If String.IsNullOrEmpty(gid) AndAlso throwOnFailure Then Throw New Exception("The settings of account " & _accountNumber & " have no SAM gid")
            Return Not String.IsNullOrEmpty(gid)
        End Function

        Private Function Spreads() As ISpreads
            If _remote Is Nothing OrElse _remote.BridgeTraderLink Is Nothing OrElse _remote.BridgeTraderLink.RemotingClient Is Nothing Then Return Nothing
            Return _remote.BridgeTraderLink.RemotingClient.Spreads()
        End Function

        ''' <summary>What the account adds to an option's ask.</summary>
        Friend ReadOnly Property OptionAskIncrement As Double
            Get
                Dim s As ISpreads = Spreads()
                Return If(s Is Nothing, 0, s.OptionAskIncrement(_accountNumber, _symbolName))
            End Get
        End Property

        ''' <summary>What the account takes off an option's bid.</summary>
        Friend ReadOnly Property OptionBidIncrement As Double
            Get
                Dim s As ISpreads = Spreads()
                Return If(s Is Nothing, 0, s.OptionBidIncrement(_accountNumber, _symbolName))
            End Get
        End Property

        ''' <summary>The next closing time of the trading day (now when there is no trading link).</summary>
        Friend Function estimateClosingTime() As Date
            Dim link As IBridgeTrader = If(_remote Is Nothing, Nothing, _remote.BridgeTraderLink)
            If link Is Nothing Then Return Date.UtcNow
            Return link.ClosingDateTime(link.ServerDateTime())
        End Function

#End Region

#Region "XML"

        ''' <summary>The account, the symbol and the settings models as one node (appended to parent when given).</summary>
        Friend Function ExportxmlEx(ByVal doc As XmlDocument, ByVal parent As Object) As XmlNode
            Dim node As XmlNode = modSharedFunctions.CreateXMLNode(doc, NodeName)
            modSharedFunctions.SetXmlAttribute(node, AccountAttribute, _accountNumber)
            modSharedFunctions.SetXmlAttribute(node, SymbolAttribute, _symbolName)
            _settings.XMLFormat = _xmlFormat
            node.AppendChild(CType(_settings, CCompanySettingsCollection).BuildXml(doc))
            If parent IsNot Nothing Then CType(parent, XmlNode).AppendChild(node)
            Return node
        End Function

        ''' <summary>Reads a node of ExportxmlEx; replace replaces the settings it holds, else merges them.</summary>
        Friend Sub ImportxmlEx(ByVal node As XmlNode, ByVal replace As Boolean)
            _accountNumber = modSharedFunctions.GetXmlAttribute(node, AccountAttribute)
            _symbolName = modSharedFunctions.GetXmlAttribute(node, SymbolAttribute)
            For Each child As XmlNode In node.ChildNodes
                Dim settingsNode As XmlNode = child
                CType(_settings, CCompanySettingsCollection).ReadSettingsNode(settingsNode, replace)
            Next
        End Sub

#End Region

#Region "Server events"

        Private Sub FXDays_DaysReloaded()
            _accountState.Reset()
        End Sub

        Private Sub ConfigurationEventHandler()
            _accountState.Reset()
        End Sub

        Private Sub ReceiveSpreadsEventHandler()
            _accountState.ResetPrices()
        End Sub

        Private Sub ReceiveLPConfigurationEventHandler()
            _accountState.ClearSnapshot()
        End Sub

#End Region

    End Class
End Namespace
