' Nested helper types for CCompanyPrices' price caching: reset routines on AccountState, a
' CacheStore of three lookup dictionaries, value-equality key classes for those dictionaries, and
' small holder types. AccountState's reset methods clear fields under its SyncRoot, and
' ResetContracts calls ClearSnapshot, which locks SyncRoot again; SyncLock is reentrant on the
' same thread, so this nesting does not block. FeedKey and OptionCacheKey compare field by field
' and build hashes by folding fields with 17 and 23 into a Long, then narrowing it with
' LongToIntegerNoOverflow.
Imports FxBPricesInterfaces.modSharedFunctions2

Namespace FxBPrices
	''' <summary>
	''' CompanyPrices
	''' </summary>
	Partial Public Class CCompanyPrices
        Implements FxBPricesInterfaces.ICompanyPrices, IDisposable

        Partial Private Class AccountState

            ''' <summary>
            ''' Clears only the four price fields and subscriptions; contract data such as
            ''' ContractIds, FeedIds and Decimals is left in place, unlike ResetContracts.
            ''' </summary>
            Public Sub ResetPrices()
                SyncLock SyncRoot
                    BidPrice = Nothing
                    AskPrice = Nothing
                    MidPrice = Nothing
                    StrikePrice = Nothing
                    ClearSubscriptions()
                End SyncLock
            End Sub

            ''' <summary>
            ''' Clears contract metadata and EntriesByQuote, then calls ClearSnapshot to drop the
            ''' quote cache, so ClearSubscriptions runs twice here: once inside ClearSnapshot and
            ''' once directly after it.
            ''' </summary>
            Public Sub ResetContracts()
                SyncLock SyncRoot
                    ContractStyle = Nothing
                    IsActive = Nothing
                    EntriesByQuote.Clear()
                    ContractIds = Nothing
                    FeedIds = Nothing
                    Volatility = Nothing
                    UnderlyingPrice = Nothing
                    Decimals = Nothing
                    FeedType = Nothing
                    IsDelayed = Nothing
                    ValuesByContract = Nothing
                    ClearSnapshot()
                    ClearSubscriptions()
                End SyncLock
            End Sub

            Public Sub ClearSnapshot()
                SyncLock SyncRoot
                    ' Only the reference is dropped, not the cache contents, so any code still
                    ' holding the old object keeps seeing its data.
                    _quoteCache = Nothing
                    ClearSubscriptions()
                End SyncLock
            End Sub
        End Class

        Friend Class PriceSettingsEntry
            Public Settings As FxBPricesInterfaces.IPricesSettings
            Public StartTime As DateTime
            Public EndTime As DateTime
            Public LastUpdatedUtc As DateTime
        End Class

        Private Class CacheStore
            Public QuotesByFeedKey _
                 As New Dictionary(Of FeedKey,
                                   COptionQuote.LegMap)
            Public EntriesByOptionKey _
                        As New Dictionary(Of OptionCacheKey,
                                             CachedOptionPrice)

            Public FeedInfoById _
                       As New Dictionary(Of Integer,
                                            OptionFeedInfo)

            Public SyncRoot As New Object

            ''' <summary>
            ''' All three dictionaries are cleared under one lock, so readers only see them emptied
            ''' together if they lock the same SyncRoot.
            ''' </summary>
            Public Sub ClearAll()
                SyncLock SyncRoot
                    QuotesByFeedKey.Clear()
                    EntriesByOptionKey.Clear()
                    FeedInfoById.Clear()
                End SyncLock
            End Sub

        End Class

        ''' <summary>
        ''' Used as the key of CacheStore.EntriesByOptionKey, so its Equals and GetHashCode must
        ''' agree on the same five fields.
        ''' </summary>
        Private Class OptionCacheKey
            Public ReadOnly Strike As Double
            Public ReadOnly Underlying As Double
            Public ReadOnly OptionType As FxBPricesInterfaces.fxbOptionType
            Public ReadOnly Expiry As DateTime
            Public ReadOnly Days As Integer

            Public Sub New(strikeValue As Double?, underlyingValue As Double?, optType As FxBPricesInterfaces.fxbOptionType, expiryDate As DateTime, dayCount As Integer)
                ' A missing strike becomes -1.0 and a missing underlying becomes -99.0, so
                ' New(Nothing, 1.2, t, d, 30) equals New(-1.0, 1.2, t, d, 30).
                Strike = strikeValue.GetValueOrDefault(-1.0)
                Underlying = underlyingValue.GetValueOrDefault(-99.0)
                OptionType = optType
                Expiry = expiryDate
                Days = dayCount
            End Sub

            Public Overrides Function Equals(obj As Object) As Boolean
                Return Me.Equals(TryCast(obj, OptionCacheKey))
            End Function
            Public Overloads Function Equals(other As OptionCacheKey) As Boolean
                If (other Is Nothing) Then
                    Return False
                End If
                If (ReferenceEquals(other, Me)) Then
                    Return True
                End If
                ' The non-short-circuit And evaluates all five comparisons. Double = treats NaN as
                ' unequal to itself, so a NaN field matches only through the ReferenceEquals check
                ' above.
                Return (Me.Strike = other.Strike) _
                    And (Me.Underlying = other.Underlying) _
                    And (Me.OptionType = other.OptionType) _
                    And (Me.Expiry = other.Expiry) _
                    And (Me.Days = other.Days)
            End Function
            Public Overrides Function GetHashCode() As Integer
                Dim hash As Long = 17
                ' In VB, integer overflow in the Long arithmetic would throw; the empty Catch then
                ' returns the partially folded value. That value is still deterministic, because
                ' the same fields always fold the same way.
                Try
                    hash = hash * 23 + Me.OptionType.GetHashCode()
                    hash = hash * 23 + Me.Strike.GetHashCode()
                    hash = hash * 23 + Me.Underlying.GetHashCode()
                    hash = hash * 23 + Me.Expiry.GetHashCode()
                    hash = hash * 23 + Me.Days.GetHashCode()
                Catch ex As Exception
                End Try
                Return modSharedFunctions.LongToIntegerNoOverflow(hash)
            End Function
        End Class

        Friend Class CachedOptionPrice
            Public CallData As COptionQuote.siteOptionDataCache
            Public PutData As COptionQuote.siteOptionDataCache
            ''' <summary>
            ''' Set once when the entry is created; it changes only if callers assign it.
            ''' </summary>
            Public LastUpdatedUtc As DateTime = DateTime.UtcNow
            Public SyncRoot As New Object
        End Class

        Private Class FeedKey
            Public ReadOnly FeedId As Integer
            Public ReadOnly ContractId As Integer
            Public ReadOnly TradeDate As DateTime
            Public ReadOnly ExpiryDate As DateTime

            Public Sub New(feedIdValue As Integer, contractIdValue As Integer, tradeDateValue As DateTime, expiryDateValue As DateTime)
                FeedId = feedIdValue
                ContractId = contractIdValue
                ' Trade dates drop their time, so trades at 09:00 and 15:00 on one day give the
                ' same key. ExpiryDate keeps its time, so two expiries on one day at different
                ' times give distinct keys.
                TradeDate = tradeDateValue.Date
                ExpiryDate = expiryDateValue
            End Sub

            Public Overrides Function Equals(obj As Object) As Boolean
                Return Me.Equals(TryCast(obj, FeedKey))
            End Function
            Public Overloads Function Equals(other As FeedKey) As Boolean
                If (other Is Nothing) Then
                    Return False
                End If
                If (ReferenceEquals(Me, other)) Then
                    Return True
                End If
                Return (Me.FeedId = other.FeedId) _
                    And (Me.ContractId = other.ContractId) _
                    And (Me.TradeDate = other.TradeDate) _
                    And (Me.ExpiryDate = other.ExpiryDate)
            End Function
            Public Overrides Function GetHashCode() As Integer
                Dim hash As Long = 17
                Try
                    hash = hash * 23 + Me.FeedId.GetHashCode()
                    hash = hash * 23 + Me.ContractId.GetHashCode()
                    hash = hash * 23 + Me.TradeDate.GetHashCode()
                    hash = hash * 23 + Me.ExpiryDate.GetHashCode()
                Catch ex As Exception
                End Try
                Return modSharedFunctions.LongToIntegerNoOverflow(hash)
            End Function
        End Class

        Private Structure PriceRange
            ''' <summary>
            ''' Nullable bounds, so an unset side is Nothing rather than a sentinel value like those
            ''' used in OptionCacheKey.
            ''' </summary>
            Public Low As Double?
            Public High As Double?
        End Structure

        ''' <summary>
        ''' Handlers receive no arguments, so they must read the current prices themselves.
        ''' </summary>
        Friend Delegate Sub PricesChangedHandler()

    End Class
End Namespace
