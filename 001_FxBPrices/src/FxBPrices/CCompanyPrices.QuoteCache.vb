' Holds the disposal logic of the company price service and two nested helpers: QuoteCache, a
' read-only table of per-liquidity-provider values with their minimum and maximum, and
' AccountState, lock-guarded per-account fields that build that cache lazily.
' AccountState.GetQuoteCache builds the QuoteCache once, from the CCompanyPrices passed on the
' first call, and reuses it afterwards. Dispose tears down the cached companies, settings, price
' source, account state and cache store. It then detaches the remoting and calendar handlers and
' drops every reference, so the instance must not be used afterwards.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports FxBPrices.FxBPricesRef
Imports r = MidebexLogger.CLogger


Namespace FxBPrices
    Partial Public Class CCompanyPrices
        Implements ICompanyPrices, IDisposable

        ''' <summary>
        ''' Disposed through IDisposable during teardown and set to Nothing afterwards.
        ''' </summary>
        Private _priceProvider As IPrices

        ''' <summary>
        ''' Gives access to the calendar and the bridge remoting client whose events Dispose unhooks
        ''' and whose provider table QuoteCache copies.
        ''' </summary>
        Private _remote As IFxBPricesRemote2

        Private _settings As ICompanySettingsCollection

        ''' <summary>
        ''' Dispose detaches the calendar and remoting handlers only when this flag is set.
        ''' </summary>
        Private _calendarLoaded As Boolean

        ''' <summary>
        ''' Makes Dispose idempotent, so a second call does nothing.
        ''' </summary>
        Private _disposed As Boolean

#Region "IDisposable Support"
        ''' <summary>
        ''' Follows the standard dispose pattern: managed members are released only when disposing
        ''' is True, but references are cleared and the flag set on either path.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                    If Me._companies IsNot Nothing Then
                        ' Locks the dictionary's SyncRoot so no other thread enumerates or changes
                        ' _companies while each entry is disposed and the dictionary cleared.
                        SyncLock CType(Me._companies, ICollection).SyncRoot
                            For Each item In Me._companies.Values
                                CType(item, IDisposable).Dispose()
                            Next
                            Me._companies.Clear()
                        End SyncLock
                    End If

                    If Me._settings IsNot Nothing Then
                        CType(Me._settings, IDisposable).Dispose()
                    End If

                    If Me._priceProvider IsNot Nothing Then
                        CType(Me._priceProvider, IDisposable).Dispose()
                    End If

                    ' Runs before _accountState is set to Nothing below, so the account state's
                    ' fields are reset under its own lock first.
                    Me._accountState.Reset()
                    Me._cacheStore.ClearAll()

                    If Me._calendarLoaded Then
                        ' Handlers are removed before _remote is cleared, because clearing it
                        ' first would make them unreachable and leave this instance subscribed.
                        If Me._remote IsNot Nothing AndAlso Me._remote.Calendar IsNot Nothing Then
                            RemoveHandler CType(Me._remote.Calendar, CFXCalendar).FXDays.DaysReloaded, AddressOf Me.FXDays_DaysReloaded
                        End If

                        If Me._remote IsNot Nothing AndAlso Me._remote.BridgeTraderLink IsNot Nothing AndAlso Me._remote.BridgeTraderLink.RemotingClient IsNot Nothing Then
                            RemoveHandler Me._remote.BridgeTraderLink.RemotingClient.ConfigurationEvent, AddressOf Me.ConfigurationEventHandler
                            RemoveHandler Me._remote.BridgeTraderLink.RemotingClient.SpreadsEvent, AddressOf Me.ReceiveSpreadsEventHandler
                            RemoveHandler Me._remote.BridgeTraderLink.RemotingClient.LPConfigurationEvent, AddressOf Me.ReceiveLPConfigurationEventHandler
                        End If
                    End If
                End If

                ' Runs whether or not disposing is True, so later access to these members fails
                ' instead of reaching released objects.
                Me._accountState = Nothing
                Me._cacheStore = Nothing
                Me._settings = Nothing
                Me._priceProvider = Nothing
                Me._remote = Nothing

                Me._disposed = True
            End If

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            ' Suppresses finalization because Dispose(True) has already done the cleanup.
            System.GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' A snapshot of provider setting values keyed by string; any missing key returns the
        ''' caller-supplied default, so an empty cache answers every query with a default.
        ''' </summary>
        Friend Class QuoteCache
            Private _spreads As New Dictionary(Of String, Double)
            Friend ReadOnly _liquidityProviders As Hashtable

            ''' <summary>
            ''' Fills the cache only if prices is not Nothing and a default symbol is found;
            ''' otherwise _liquidityProviders stays Nothing and every lookup falls back to its
            ''' default.
            ''' </summary>
            Public Sub New(ByRef prices As CCompanyPrices)
                Dim symbolName As String = Nothing
                Dim symbol As ISymbol = Nothing
                If prices IsNot Nothing AndAlso prices.TryGetDefaultSymbol(symbolName, symbol, False) Then
                    ' Works on a shallow clone of the remoting client's provider table, so changes
                    ' to the live table do not affect the loops below.
                    _liquidityProviders = CType(prices._remote.BridgeTraderLink.RemotingClient.LiquidityProviders().Clone(), Hashtable)
                    For Each row As lpRowStruct In _liquidityProviders.Values
                        StoreProviderValue(prices, symbolName, symbol, "", row, 0.0)
                        StoreProviderValue(prices, symbolName, symbol, "", row, 9999999999.0)
                        StoreProviderValue(prices, symbolName, symbol, "", row, 0.0)
                        StoreProviderValue(prices, symbolName, symbol, "", row, 99999999999.0)
                    Next
                    StoreMinimumSpread(prices, symbolName, symbol, "", _liquidityProviders, 0.0)
                    StoreMinimumSpread(prices, symbolName, symbol, "", _liquidityProviders, 0.0)
                    StoreMaximumSpread(prices, symbolName, symbol, "", _liquidityProviders, Double.MaxValue)
                    StoreMaximumSpread(prices, symbolName, symbol, "", _liquidityProviders, Double.MaxValue)
                End If
            End Sub

            ''' <summary>
            ''' Keeps the smallest setting among providers with txnType 1 whose active, serviceReady
            ''' and dealerEnabled flags are all nonzero. For example, values 1.5 and 0.8 give 0.8.
            ''' If no provider qualifies, minimum stays at Double.MaxValue and is replaced by
            ''' defaultValue.
            ''' </summary>
            Private Sub StoreMinimumSpread(ByRef prices As CCompanyPrices, ByVal symbolName As String, ByVal symbol As ISymbol, ByVal key As String, ByRef providers As Hashtable, ByVal defaultValue As Double)
                Dim value As Double
                Dim spreadKey As String = "" & key
                Dim minimum As Double = Double.MaxValue
                For Each row As lpRowStruct In providers.Values
                    If row.txnType = 1 And row.active <> 0 And row.serviceReady <> 0 And row.dealerEnabled <> 0 Then
                        value = prices.GetLiquidityProviderSetting(symbolName, symbol, key, row.lpID.ToString(), 0.0, #9/9/9999#)
                        If value < minimum Then
                            minimum = value
                        End If
                    End If
                Next
                If minimum = Double.MaxValue Then
                    minimum = defaultValue
                End If
                _spreads(spreadKey) = minimum
            End Sub

            ''' <summary>
            ''' Mirror of StoreMinimumSpread: it keeps the largest value among the same qualifying
            ''' providers, passes Double.MaxValue as the lookup fallback, and uses defaultValue when
            ''' no provider qualified and maximum is still Double.MinValue.
            ''' </summary>
            Private Sub StoreMaximumSpread(ByRef prices As CCompanyPrices, ByVal symbolName As String, ByVal symbol As ISymbol, ByVal key As String, ByRef providers As Hashtable, ByVal defaultValue As Double)
                Dim value As Double
                Dim spreadKey As String = "" & key
                Dim maximum As Double = Double.MinValue
                For Each row As lpRowStruct In providers.Values
                    If row.txnType = 1 And row.active <> 0 And row.serviceReady <> 0 And row.dealerEnabled <> 0 Then
                        value = prices.GetLiquidityProviderSetting(symbolName, symbol, key, row.lpID.ToString(), Double.MaxValue, #9/9/9999#)
                        If value > maximum Then
                            maximum = value
                        End If
                    End If
                Next
                If maximum = Double.MinValue Then
                    maximum = defaultValue
                End If
                _spreads(spreadKey) = maximum
            End Sub

            ''' <summary>
            ''' Stores one provider's setting under key plus the provider's prefSettingsFeed as
            ''' text. For example, a row with prefSettingsFeed 3 is saved under "3", which Item(3)
            ''' reads back.
            ''' </summary>
            Private Sub StoreProviderValue(ByRef prices As CCompanyPrices, ByVal symbolName As String, ByVal symbol As ISymbol, ByVal key As String, ByRef row As lpRowStruct, ByVal defaultValue As Double)
                Dim valueKey As String = key & "" & CStr(row.prefSettingsFeed)
                Dim value As Double = prices.GetLiquidityProviderSetting(symbolName, symbol, key, row.lpID.ToString(), defaultValue, #9/9/9999#)
                _spreads(valueKey) = value
            End Sub

            ''' <summary>
            ''' Builds the key in the same form StoreProviderValue writes, so an index matches a
            ''' provider's prefSettingsFeed.
            ''' </summary>
            Private Function GetSpread(ByVal index As Integer, ByVal prefix As String, ByVal defaultValue As Double) As Double
                Dim key As String = prefix & "" & CStr(index)
                Return GetOrDefault(key, defaultValue)
            End Function

            Private Function GetOrDefault(ByVal key As String, ByVal defaultValue As Double) As Double
                Dim value As Double
                If Not _spreads.TryGetValue(key, value) Then
                    value = defaultValue
                End If
                Return value
            End Function

            ''' <summary>
            ''' Reads the per-provider value for the given feed index, or 0.0 if no value was stored
            ''' for it.
            ''' </summary>
            Default Friend ReadOnly Property Item(ByVal index As Integer) As Double
                Get
                    Return GetSpread(index, "", 0.0)
                End Get
            End Property

            ''' <summary>
            ''' Uses the same key as Item; only the fallback returned for an absent index differs.
            ''' </summary>
            Friend ReadOnly Property MinimumAt(ByVal index As Integer) As Double
                Get
                    Return GetSpread(index, "", 9999999999.0)
                End Get
            End Property

            Friend ReadOnly Property MaximumAt(ByVal index As Integer) As Double
                Get
                    Return GetSpread(index, "", 99999999999.0)
                End Get
            End Property

            Friend ReadOnly Property SpreadAt(ByVal index As Integer) As Double
                Get
                    Return GetSpread(index, "", 0.0)
                End Get
            End Property

            ''' <summary>
            ''' Looks up a value stored by name, returning 0.0 when none is present.
            ''' </summary>
            Friend Function GetMinimumFor(ByVal name As String) As Double
                Dim key As String = "" & name
                Return GetOrDefault(key, 0.0)
            End Function

            ''' <summary>
            ''' Returns Double.MaxValue when the name is absent, so an absent maximum does not cap a
            ''' value.
            ''' </summary>
            Friend Function GetMaximumFor(ByVal name As String) As Double
                Dim key As String = "" & name
                Return GetOrDefault(key, Double.MaxValue)
            End Function
        End Class

        Partial Private Class AccountState
            ''' <summary>
            ''' Lock object shared by GetQuoteCache, Reset and ClearSubscriptions for this state's
            ''' mutable fields.
            ''' </summary>
            Public SyncRoot As Object = New Object()
            Private _quoteCache As QuoteCache = Nothing
            Public IsActive As Boolean? = Nothing
            Public ContractStyle As OptionContractStyle? = Nothing
            Public ContractIds As List(Of Integer) = Nothing
            Public FeedIds As List(Of Integer) = Nothing
            Public BidPrice As Double? = Nothing
            Public AskPrice As Double? = Nothing
            Public MidPrice As Double? = Nothing
            Public StrikePrice As Double? = Nothing
            Public Volatility As Double? = Nothing
            Public UnderlyingPrice As Double? = Nothing
            Public EntriesByQuote As New Dictionary(Of COptionQuote.OptionContext2, PriceSettingsEntry)
            Public _subscribedSymbols As List(Of Integer)
            Public _symbolGroups As New Dictionary(Of String, List(Of Integer))
            Public Decimals As Integer? = Nothing
            Public FeedType As AggregateFeedType? = Nothing
            Public IsDelayed As Boolean? = Nothing
            Public ValuesByContract As Dictionary(Of Integer, Double)
            Public _lastRefreshUtc As DateTime = DateTime.UtcNow

            ''' <summary>
            ''' Lazily creates the cache under the lock so concurrent callers get one shared
            ''' instance. The prices argument matters only on the first call; later calls return the
            ''' existing cache.
            ''' </summary>
            Public Function GetQuoteCache(ByRef prices As CCompanyPrices) As QuoteCache
                SyncLock SyncRoot
                    If _quoteCache Is Nothing Then
                        _quoteCache = New QuoteCache(prices)
                    End If
                    Return _quoteCache
                End SyncLock
            End Function

            ''' <summary>
            ''' Runs both resets inside one lock, so other threads never see prices cleared while
            ''' contracts are not. Monitor locks are reentrant, so helpers that take SyncRoot again
            ''' do not deadlock.
            ''' </summary>
            Public Sub Reset()
                SyncLock SyncRoot
                    ResetPrices()
                    ResetContracts()
                End SyncLock
            End Sub

            ''' <summary>
            ''' Drops the subscription list and symbol groups and restarts the refresh timestamp,
            ''' all under the lock.
            ''' </summary>
            Private Sub ClearSubscriptions()
                SyncLock SyncRoot
                    _subscribedSymbols = Nothing
                    _symbolGroups.Clear()
                    _lastRefreshUtc = DateTime.UtcNow
                End SyncLock
            End Sub
        End Class

    End Class

End Namespace
