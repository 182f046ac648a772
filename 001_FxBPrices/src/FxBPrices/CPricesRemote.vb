Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Synchronizer

Namespace FxBPrices

    ''' <summary>
    ''' The client of the pricing server (IFxBPricesServer): symbols, current prices (pushed by the
    ''' server once attached, else asked for), historic prices and the settings of each account.
    ''' Options are priced here, by COptionQuote, from those prices and settings.
    ''' </summary>
    Public Class CPricesRemote
        Inherits FxBRemotingClient.FxBRemotingClient
        Implements IFxBPricesRemote2, IExchangeRate

        Private ReadOnly _bridgeTrader As IBridgeTrader
        Private ReadOnly _calendar As IFXCalendar
        Private ReadOnly _exchangeRate As New CExchangeRate
        Private ReadOnly _pushedPrices As New Dictionary(Of String, PriceRecord)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _accounts As New Dictionary(Of String, CCompanyPrices)
        Private _symbols As ISymbolCollection

        ''' <summary>Set from the BridgeTrader settings.</summary>
        Public Property AskAboveBidIsMinimumSpread As Boolean

        ''' <summary>Connects to the first of servers that answers; throws when none does.</summary>
        Public Sub New(ByVal servers As List(Of Uri), ByVal timeoutMilliseconds As Integer, ByVal bridgeTrader As IBridgeTrader, ByVal calendar As IFXCalendar)
            _bridgeTrader = bridgeTrader
            _calendar = calendar
            Connect(servers, timeoutMilliseconds, SecurityOptions.None, CompressionOptions.None, If(bridgeTrader Is Nothing, Nothing, bridgeTrader.SessionID))
        End Sub

        Private Function Server() As IFxBPricesServer
            Return DirectCast(fxbRemotingServer(), IFxBPricesServer)
        End Function

        Protected Overrides Function ServerInterfaceType() As Type
            Return GetType(IFxBPricesServer)
        End Function

        Protected Overrides Sub AttachClientToServer()
            Server().AttachClient(SessionID, ClientCallbackName)
        End Sub

        ''' <summary>Raised, with its symbol, when a price the server pushed has become the current one.</summary>
        Public Event PriceUpdated(ByVal symbol As String)

        ''' <summary>A price the server pushed: it is the symbol's current price from now on.</summary>
        Protected Overrides Sub HandleBatchUpdateEvent(eventItem As Object)
            Dim record As PriceRecord = TryCast(eventItem, PriceRecord)
            If record Is Nothing Then Return
            SyncLock _pushedPrices
                _pushedPrices(record.Symbol) = record
            End SyncLock
            RaiseEvent PriceUpdated(record.Symbol)
        End Sub

        Public ReadOnly Property BridgeTraderLink As IBridgeTrader Implements IFxBPricesRemote2.BridgeTraderLink
            Get
                Return _bridgeTrader
            End Get
        End Property

        Public ReadOnly Property Calendar As IFXCalendar Implements IFxBPricesRemote2.Calendar
            Get
                Return _calendar
            End Get
        End Property

        ''' <summary>The server's symbols, read once.</summary>
        Public Function GetAllSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetAllSymbols
            If _symbols Is Nothing Then _symbols = New CSymbolCollection(Server().GetSymbols().Select(Function(r) CType(New CSymbol(r), ISymbol)))
            Return _symbols
        End Function

        Public Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As Date) As IPrices Implements IFxBPricesRemote2.GetExchangeRate
            Return _exchangeRate.GetExchangeRate(Symbol, BaseCurrency, dateRequest, Me)
        End Function

        Public Function ServerDateTime() As Date Implements IExchangeRate.ServerDateTime
            Return MyBase.DateTime()
        End Function

        Public Function Symbols() As ISymbolCollection Implements IExchangeRate.Symbols
            Return GetAllSymbols()
        End Function

        ''' <summary>A new CPrices each call; Nothing when the symbol has no price.</summary>
        Public Function GetCurrentPrice(ByVal Symbol As String) As IPrices Implements IExchangeRate.GetCurrentPrice
            Dim record As PriceRecord = Nothing
            SyncLock _pushedPrices
                _pushedPrices.TryGetValue(Symbol, record)
            End SyncLock
            If record Is Nothing Then record = Server().GetCurrentPrice(Symbol)
            Return If(record Is Nothing, Nothing, New CPrices(record))
        End Function

        Public Function GetHistoricPrice(ByVal Symbol As String, ByVal PriceDate As Date) As IPrices Implements IExchangeRate.GetHistoricPrice
            Dim record As PriceRecord = Server().GetHistoricPrice(Symbol, PriceDate)
            Return If(record Is Nothing, Nothing, New CPrices(record))
        End Function

        Public Sub Log(ByVal Message As String) Implements IExchangeRate.Log
            WriteSessionLog(Message)
        End Sub

        Friend Function CompanySettings(ByVal accountNumber As String, ByVal symbol As String) As String
            Return Server().GetCompanySettings(accountNumber, symbol)
        End Function

        Friend Function AccountValues(ByVal accountNumber As String, ByVal symbol As String) As Dictionary(Of SAMDataValues, Double)
            Return Server().GetAccountValues(accountNumber, symbol)
        End Function

        ''' <summary>The company prices of an account for a symbol, given by either name (one instance each).</summary>
        Public Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As ICompanyPrices
            Dim account As CCompanyPrices = Nothing
            SyncLock _accounts
                If Not _accounts.TryGetValue(AccountNumber, account) Then
                    account = New CCompanyPrices(Me, False) With {.AccountNumber = AccountNumber}
                    _accounts(AccountNumber) = account
                End If
            End SyncLock
            Return account.SymbolPrices(If(GetAllSymbols()(Symbol)?.Symbol, Symbol))
        End Function

        ''' <summary>
        ''' A quote of the account's option; a knock-out when strategy is KnockOut. cutTime, when
        ''' given, replaces the cut time of the expiry's settings.
        ''' </summary>
        Public Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal optionType As fxbOptionType, ByVal strike As Double, ByVal expirationDate As Date,
                                           Optional ByVal cutTime As TimeSpan? = Nothing, Optional ByVal dateRequested As Date? = Nothing,
                                           Optional ByVal strategy As OptionStrategies = OptionStrategies.Vanilla, Optional ByVal barrier As Double = 0) As IOptionQuote
            Dim prices As ICompanyPrices = AccountCompanyPrices(AccountNumber, Symbol)
            Dim quote As COptionQuote
            If strategy = OptionStrategies.KnockOut Then
                quote = New COptionQuoteKnockout(prices, dateRequested, barrier)
            Else
                quote = New COptionQuote(prices, dateRequested)
            End If
            quote.OptionType = optionType
            quote.StrikePrice = strike
            quote.ExpirationDate = expirationDate
            If cutTime.HasValue Then quote.CutTime = cutTime.Value
            Return quote
        End Function

        Public Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                SyncLock _accounts
                    For Each account As CCompanyPrices In _accounts.Values
                        account.Dispose()
                    Next
                    _accounts.Clear()
                End SyncLock
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
