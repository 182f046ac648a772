' Maintains per-account and shared price caches and evicts entries whose last-update stamp is
' older than a cutoff. GetOrAddOptionPrice hands out option-price entries from the shared store
' and re-stamps them on each lookup, so entries that are still being used stay alive.
' CleanOldCaches computes the cutoff and lets PurgeStaleEntries walk this account and,
' recursively, every nested child in _companies. It then purges the shared feed-key and option-key
' stores itself. Each store is read and changed only while its own SyncRoot is held, and the
' result is reported as a removed count plus a status text.
Imports System.Text
Imports ElsymLogger
Imports FxBPricesInterfaces

Namespace FxBPrices
    Partial Public Class CCompanyPrices
        Implements ICompanyPrices, IDisposable
        ''' <summary>
        ''' Child accounts. PurgeStaleEntries casts each value to CCompanyPrices and recurses into
        ''' it, so every value must be that concrete type.
        ''' </summary>
        Private _companies As Dictionary(Of String, ICompanyPrices)
        Private _cacheStore As CacheStore
        Private _accountState As AccountState
        ''' <summary>
        ''' When False, GetOrAddOptionPrice returns a new entry that is stored nowhere, so it is
        ''' never shared, reused or purged.
        ''' </summary>
        Public UseSharedOptionPriceCache As Boolean

        Friend ReadOnly Property AccountCacheResetDate() As DateTime
            Get
                ' The read takes the same account-state lock that PurgeStaleEntries holds while
                ' changing that state.
                SyncLock _accountState.SyncRoot
                    Return _accountState._lastRefreshUtc
                End SyncLock
            End Get
        End Property

        Friend Function GetOrAddOptionPrice(ByVal id As Integer, ByVal optionType As fxbOptionType, ByVal expirationDate As DateTime, ByVal strikePrice As Double?, ByVal secondStrikePrice As Double?) As CachedOptionPrice
            If UseSharedOptionPriceCache Then
                SyncLock _cacheStore.SyncRoot
                    Dim Quote As CachedOptionPrice = Nothing
                    Dim Key As New OptionCacheKey(strikePrice, secondStrikePrice, optionType, expirationDate, id)
                    If Not _cacheStore.EntriesByOptionKey.TryGetValue(Key, Quote) Then
                        Quote = New CachedOptionPrice()
                        _cacheStore.EntriesByOptionKey(Key) = Quote
                    End If
                    ' Every lookup stamps the entry, whether it was found or just created, so an
                    ' entry in use stays newer than the cutoff in CleanOldCaches and only
                    ' untouched entries age out.
                    Quote.LastUpdatedUtc = DateTime.UtcNow
                    Return Quote
                End SyncLock
            End If
            Return New CachedOptionPrice()
        End Function

        Public Function CleanOldCaches(ByVal ageMilliseconds As Double, ByRef Status As String) As Integer Implements FxBPricesInterfaces.ICompanyPrices.CleanOldCaches
            Dim Account As CCompanyPrices
            Dim TotalAccounts As Integer
            Dim TotalEntries As Integer
            Dim B As Benchmarker
            Dim LocalData As StringBuilder
            ' Cutoff time. For example, with ageMilliseconds = 60000 an entry last stamped 90 s
            ' ago is removed and one stamped 30 s ago is kept.
            Dim Time As Date = Date.UtcNow.AddMilliseconds(-1 * ageMilliseconds)

            TotalAccounts = 0
            TotalEntries = 0
            B = New Benchmarker()
            B.Mark("ClearCache")
            LocalData = Nothing
            B.Mark("ClearCache")
            Account = Me
            ' PurgeStaleEntries replaces LocalData with a fresh builder and sets TotalEntries to
            ' the account tree's entry count before removal. Its return value starts the
            ' removed-entry tally, which the shared stores then add to.
            TotalAccounts = PurgeStaleEntries(Account, Time, LocalData, TotalEntries)
            B.Mark("RemoveLocal")
            SyncLock _cacheStore.SyncRoot
                ' Keys are collected first and removed after the loop, because a Dictionary cannot
                ' be modified while a For Each is enumerating it.
                Dim QuotesToRemove As New List(Of FeedKey)
                ' The count is taken before removal, so TotalEntries reports entries examined, not
                ' entries left.
                TotalEntries += _cacheStore.QuotesByFeedKey.Count
                For Each kvp As KeyValuePair(Of FeedKey, COptionQuote.LegMap) In _cacheStore.QuotesByFeedKey
                    B.Mark("SearchForOld")
                    B.Mark("CheckAge")
                    If (kvp.Value.LastUpdatedUtc < Time) Then
                        QuotesToRemove.Add(kvp.Key)
                    End If
                Next
                TotalAccounts += QuotesToRemove.Count
                For Each Key As FeedKey In QuotesToRemove
                    B.Mark("DeleteOld")
                    B.Mark("RemoveQuote")
                    _cacheStore.QuotesByFeedKey.Remove(Key)
                Next
                TotalEntries += _cacheStore.EntriesByOptionKey.Count
                Dim OptionQuotesToRemove As New List(Of OptionCacheKey)
                For Each kvp As KeyValuePair(Of OptionCacheKey, CachedOptionPrice) In _cacheStore.EntriesByOptionKey
                    B.Mark("SearchForOld")
                    B.Mark("CheckAge")
                    If (kvp.Value.LastUpdatedUtc < Time) Then
                        OptionQuotesToRemove.Add(kvp.Key)
                    End If
                Next
                TotalAccounts += OptionQuotesToRemove.Count
                For Each Key As OptionCacheKey In OptionQuotesToRemove
                    B.Mark("DeleteOld")
                    _cacheStore.EntriesByOptionKey.Remove(Key)
                    B.Mark("DeleteOld")
                Next
            End SyncLock
            Dim sym As String = If(Symbol?.SymbolLongName, "")
            B.Mark("BuildStatus")
            ' Status is assigned only when something was removed; otherwise the caller's ByRef
            ' value stays as passed in.
            If TotalAccounts > 0 Then
                Status = "Symbol " & sym & ": " & CStr(TotalAccounts) & " caches and their " & CStr(TotalEntries) & " entries older than" & CStr(ageMilliseconds) & "ms were removed. TimedStats: " & B.AllTagStats() & ", Tagstats: " & LocalData.ToString() & "."
            End If
            ' This is the number of entries removed across the account tree and both shared
            ' stores.
            Return TotalAccounts
        End Function

        Private Shared Function PurgeStaleEntries(ByRef Account As CCompanyPrices, ByVal Time As Date, ByRef B As StringBuilder, ByRef TotalEntries As Integer) As Integer
            Dim Status As String = Nothing
            ' B is always replaced here, so any builder the caller passed in is discarded.
            B = New StringBuilder
            Dim Total As Integer = 0

            Dim Bench As New Benchmarker
            Bench.Mark("ClearCache")

            SyncLock Account._accountState.SyncRoot
                Dim QuotesToRemove As New List(Of COptionQuote.OptionContext2)
                ' This overwrites the caller's value with this account's own count; the counts of
                ' the children are added further down.
                TotalEntries = Account._accountState.EntriesByQuote.Count
                For Each kvp As KeyValuePair(Of COptionQuote.OptionContext2, PriceSettingsEntry) In Account._accountState.EntriesByQuote
                    Bench.Mark("SearchForOld")
                    Bench.Mark("CheckAge")
                    If (kvp.Value.LastUpdatedUtc < Time) Then
                        QuotesToRemove.Add(kvp.Key)
                    End If
                Next
                Total += QuotesToRemove.Count
                For Each Key As COptionQuote.OptionContext2 In QuotesToRemove
                    Bench.Mark("DeleteOld")
                    Account._accountState.EntriesByQuote.Remove(Key)
                    Bench.Mark("RemoveQuote")
                Next
            End SyncLock
            Bench.Mark("ClearCache")

            Status = Account.AccountNumber
            ' An account with no number appears as "(none)" in the log text.
            If Status Is Nothing Then
                Status = "(none)"
            End If
            B.Append("Removed " & CStr(Total) & " caches and their " & CStr(TotalEntries) & " entries of account " & Status & " older than " & CStr(Date.UtcNow.Subtract(Time).TotalMilliseconds) & "ms. TimedStats: " & Bench.AllTagStats())

            ' The account-state lock is already released at this point. The children dictionary,
            ' however, stays locked while each child is purged under its own locks.
            SyncLock CType(Account._companies, ICollection).SyncRoot
                For Each Value As ICompanyPrices In Account._companies.Values
                    Dim Ac As CCompanyPrices = CType(Value, CCompanyPrices)
                    Dim AccountLog As StringBuilder = Nothing
                    Dim TotalAccountEntries As Integer = 0
                    ' Each child purges its own entries and, through the same recursion, its own
                    ' children. Its removed count, entry count and log text are then folded into
                    ' this account's totals.
                    Total += PurgeStaleEntries(Ac, Time, AccountLog, TotalAccountEntries)
                    TotalEntries += TotalAccountEntries
                    B.Append(AccountLog)
                Next
            End SyncLock

            Return Total
        End Function
    End Class
End Namespace
