' Caches option price data per distinct request, keyed by option type, horizon list, value date
' and bid/ask. OptionPriceKey gives value equality and a matching hash so that equal requests find
' the same entry. PriceCacheDictionary.GetOrCreate builds a key from the request, then returns the
' stored CachedPriceEntry or stores a new empty one. Each entry holds per-PriceValueTypes data
' maps, a last-updated time and a lock object.
Imports FxBPrices
Imports FxBPricesInterfaces

Namespace FxBPricesExport

    ''' <summary>
    ''' Value key for PriceCacheDictionary. Equals and GetHashCode both read the same fields with
    ''' the same null defaults, so keys that are equal always hash alike.
    ''' </summary>
    Friend Class OptionPriceKey
        Public ReadOnly Bid As Double?
        Public ReadOnly Ask As Double?
        Public ReadOnly ValueDate As DateTime
        Public ReadOnly Horizons As List(Of Integer)
        Public ReadOnly OptionType As fxbOptionType

        Public Sub New(ByVal optType As fxbOptionType, ByVal horizonList As List(Of Integer), ByVal valDate As DateTime, ByVal bidValue As Double?, ByVal askValue As Double?)
            Bid = bidValue
            Ask = askValue
            ValueDate = valDate
            Horizons = horizonList
            OptionType = optType
            ' A missing horizon list becomes an empty one, so a key built with Nothing equals and
            ' hashes like one built with an empty list.
            If Horizons Is Nothing Then
                Horizons = New List(Of Integer)
            End If
        End Sub

        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            Return Equals(TryCast(obj, OptionPriceKey))
        End Function

        Public Overloads Function Equals(ByVal other As OptionPriceKey) As Boolean
            If other Is Nothing Then
                Return False
            End If
            If Object.ReferenceEquals(Me, other) Then
                Return True
            End If
            ' A null Bid counts as -1 and a null Ask as -999, so a null Bid matches an explicit
            ' Bid of -1. Horizons must match element by element in the same order.
            If Bid.GetValueOrDefault(-1) = other.Bid.GetValueOrDefault(-1) And
               Ask.GetValueOrDefault(-999) = other.Ask.GetValueOrDefault(-999) And
               DateTime.Compare(ValueDate, other.ValueDate) = 0 And
               Horizons.SequenceEqual(other.Horizons) And
               OptionType = other.OptionType Then
                Return True
            End If
            Return False
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash grows in a Long. Horizons stop being mixed in once the value leaves Integer
            ' range, which keeps the next multiply by 23 from running far past that range.
            Dim hash As Long = 17
            Try
                hash = hash * 23 + Bid.GetValueOrDefault(-1).GetHashCode()
                hash = hash * 23 + Ask.GetValueOrDefault(-999).GetHashCode()
                hash = hash * 23 + ValueDate.GetHashCode()
                hash = hash * 23 + OptionType.GetHashCode()
                For Each horizon As Integer In Horizons
                    If hash > Integer.MaxValue Then
                        Exit For
                    End If
                    If hash < Integer.MinValue Then
                        Exit For
                    End If
                    hash = hash * 23 + horizon.GetHashCode()
                Next
            Catch ex As Exception
            End Try
            Return modSharedFunctions.LongToIntegerNoOverflow(hash)
        End Function
    End Class

    Friend Class PriceCacheDictionary
        Inherits Dictionary(Of OptionPriceKey, CachedPriceEntry)

        Public ReadOnly CreatedUtc As DateTime

        Public Sub New()
            CreatedUtc = DateTime.UtcNow
        End Sub

        Friend Function GetOrCreate(ByVal horizonList As List(Of Integer), ByVal optType As fxbOptionType, ByVal valDate As DateTime, ByVal bidValue As Double?, ByVal askValue As Double?) As CachedPriceEntry
            Dim key As OptionPriceKey = New OptionPriceKey(optType, horizonList, valDate, bidValue, askValue)
            Dim entry As CachedPriceEntry = Nothing
            ' On a miss, a new empty entry is stored under the key. On a hit, only the entry's
            ' LastUpdated is refreshed to the current UTC time.
            If Not TryGetValue(key, entry) Then
                entry = New CachedPriceEntry()
                Me(key) = entry
            Else
                entry.LastUpdated = DateTime.UtcNow
            End If
            Return entry
        End Function
    End Class

    Friend Class CachedPriceEntry
        Public AccountDataByType As New Dictionary(Of PriceValueTypes, COptionQuote.accountOptionDataCacheList)
        Public PriceLevelsByType As New Dictionary(Of PriceValueTypes, COptionQuote.priceDataLevels)
        Public LastUpdated As DateTime = DateTime.UtcNow
        ''' <summary>
        ''' A lock object exposed for code that shares the entry.
        ''' </summary>
        Public SyncRoot As Object = New Object()
    End Class

End Namespace
