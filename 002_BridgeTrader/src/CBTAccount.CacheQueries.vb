' Answers read-only queries against a positions cache whose indexes, keyed by account, product and
' order, are filled through AddPosition, and declares small helper classes used alongside it.
' CreateCache builds a new cache from a chosen subset of positions by feeding each one to
' AddPosition. GetAccountBalance combines an account's positions with its snapshot from
' AccountInfos and stores the result in AccountBalances for later calls. ScenarioResultCache keeps
' per-option-position values under integer keys, and each value stays readable for 30 seconds
' after it is written.
Imports BridgeTraderInterfaces

Partial Public Class CBTAccount

    Partial Private Class PositionsCache

        Public Function GetAccountBalance(accountNumber As String) As IBTAccountBalanceInfo
            Dim rv As IBTAccountBalanceInfo = Nothing

            ' A stored balance is returned without rebuilding. Otherwise the balance is built from
            ' the account's positions and its snapshot.
            If Not AccountBalances.TryGetValue(accountNumber, rv) Then
                Dim positions = GetByAccount(accountNumber)

                If positions IsNot Nothing Then
                    ' An account with no positions gets a fresh empty balance that is not stored
                    ' in AccountBalances, so each call for such an account builds a new object.
                    If Not positions.Any Then
                        rv = New CBTAccountBalanceInfo(mBridgeTrader, accountNumber)
                    Else
                        ' The snapshot is Nothing when the account is not in AccountInfos; it is
                        ' passed on as is.
                        Dim accountMarks = GetAccountSnapshot(accountNumber)

                        rv = New CBTAccountBalanceInfo(mBridgeTrader, positions, accountMarks)
                        AccountBalances(accountNumber) = rv
                    End If
                End If
            End If
            Return rv
        End Function

        Public Function CreateCache(accountNumber As String) As PositionsCache
            ' An empty or unknown account number yields an empty enumerable, so the new cache is
            ' empty rather than Nothing.
            Return CreateCache(GetByAccount(accountNumber))
        End Function

        Public Function CreateCache() As PositionsCache
            Return CreateCache(AllPositions)
        End Function

        Private Function CreateCache(positions As IEnumerable(Of IBTPosition)) As PositionsCache
            ' The new cache shares this cache's mBridgeTrader. Positions are added one by one in
            ' the order the source enumerates them.
            Dim rv As New PositionsCache(mBridgeTrader)

            If positions IsNot Nothing Then
                For Each position In positions
                    rv.AddPosition(position)
                Next
            End If
            Return rv
        End Function

        Public ReadOnly Property AccountCurrency As String
            Get
                ' A non-empty common base currency takes precedence. A null or empty one falls
                ' back to the trader's base currency.
                If Not String.IsNullOrEmpty(mCommonBaseCurrency) Then

                    Return mCommonBaseCurrency
                Else

                    Return mBridgeTrader.BaseCurrency
                End If
            End Get
        End Property

        Public Function GetPositionsByOrder() As Dictionary(Of Long, IBTPosition)
            Return PositionsByOrder
        End Function

        Public Function GetAllPositions() As List(Of IBTPosition)
            Return AllPositions
        End Function

        Public Function GetPositionsByAccount() As Dictionary(Of String, List(Of IBTPosition))
            Return PositionsByAccount
        End Function

        Public Function GetOrderPositions() As List(Of IBTPosition)
            Return OrderPositions
        End Function

        Public Function GetOpenPositions() As List(Of IBTOpenPosition)
            Return OpenPositions
        End Function

        Public Function GetByAccount(accountNumber As String) As IEnumerable(Of IBTPosition)
            ' Never returns Nothing: an unknown, null or empty account gives an empty sequence.
            Return GetPositions(accountNumber, SummaryScope.Account)
        End Function

        Public Function GetByAccounts(accountNumbers As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            Return GetPositions(accountNumbers, SummaryScope.Account)
        End Function

        Public Function GetByProduct(product As String) As IEnumerable(Of IBTPosition)
            Return GetPositions(product, SummaryScope.Product)
        End Function

        Public Function GetByProducts(products As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            Return GetPositions(products, SummaryScope.Product)
        End Function

        Private Function GetPositions(key As String, kind As SummaryScope) As IEnumerable(Of IBTPosition)
            Dim positions As List(Of IBTPosition) = Nothing

            ' A null or empty key skips the lookup. A missing key, or a kind other than Account or
            ' Product, leaves positions as Nothing, which becomes an empty sequence below.
            If Not String.IsNullOrEmpty(key) Then
                Select Case kind
                    Case SummaryScope.Account
                        PositionsByAccount.TryGetValue(key, positions)
                    Case SummaryScope.Product
                        PositionsByProduct.TryGetValue(key, positions)
                End Select
            End If

            Return If(positions, Enumerable.Empty(Of IBTPosition)())
        End Function

        Private Function GetPositions(keys As IEnumerable(Of String), kind As SummaryScope) As IEnumerable(Of IBTPosition)
            Dim result As IEnumerable(Of IBTPosition)

            ' Null or empty keys return the whole list instead of an empty result. Account
            ' filtering reads the list held in OrderPositions, while product
            ' filtering reads AllPositions.
            If keys?.Any Then
                ' A single key uses the dictionary index. Account keys {"A"} read
                ' PositionsByAccount("A"), while {"A","B"} filter OrderPositions, so the two paths
                ' read different lists. keys is enumerated several times, by Any, Count and each
                ' Contains, so a lazy source runs again on each pass.
                If keys.Count = 1 Then
                    result = GetPositions(keys.First, kind)
                Else
                    Select Case kind
                        Case SummaryScope.Account
                            ' Where is deferred: the filter runs only when the caller enumerates
                            ' the result. Changes to the list or to keys before then are reflected
                            ' in it.
                            result = OrderPositions.Where(Function(p) keys.Contains(p.AccountNumber))
                        Case SummaryScope.Product
                            result = AllPositions.Where(Function(p) keys.Contains(p.Product))
                        Case Else
                            result = Enumerable.Empty(Of IBTPosition)()
                    End Select
                End If
            Else
                Select Case kind
                    Case SummaryScope.Account
                        result = OrderPositions
                    Case SummaryScope.Product
                        result = AllPositions
                    Case Else
                        result = Enumerable.Empty(Of IBTPosition)()
                End Select
            End If

            Return result
        End Function

        Public Function GetAccountSnapshot(accountNumber As String) As AccountBalanceSnapshot
            Dim acccountMarks As AccountBalanceSnapshot = Nothing

            ' Null or empty numbers and accounts not in AccountInfos return Nothing.
            If Not String.IsNullOrEmpty(accountNumber) Then
                AccountInfos.TryGetValue(accountNumber, acccountMarks)

            End If
            Return acccountMarks
        End Function

        Public Function GetProducts() As IEnumerable(Of String)
            ' Each distinct product appears once, as a ProductCount key.
            Return ProductCount.Keys
        End Function

        Public Function GetSpotProducts() As IEnumerable(Of String)
            Return SpotProductCount.Keys
        End Function

        Public Function GetOptionProducts() As IEnumerable(Of String)
            Return OptionProductCount.Keys
        End Function

        Public Function GetAccountNumbers() As IEnumerable(Of String)
            Return AccountInfos.Keys
        End Function

        Public Function ContainsAccount(key As String) As Boolean
            Return AccountInfos.ContainsKey(key)
        End Function

        Public Function GetDemoAccounts() As HashSet(Of String)
            Return DemoAccounts
        End Function

        Public Function GetKnownAccounts() As HashSet(Of String)
            Return KnownAccounts
        End Function

        Public Function GetProductMargins() As Dictionary(Of AccountProductKey, Double)
            Return ProductMargins
        End Function

        Public Function GetPositionByOrder(orderId As Long) As IBTOpenPosition
            Dim rv As IBTPosition = Nothing
            ' Returns Nothing when no position is indexed for the order id, or when the indexed
            ' position is not an IBTOpenPosition.
            PositionsByOrder.TryGetValue(orderId, rv)
            Return TryCast(rv, IBTOpenPosition)
        End Function

    End Class

    ''' <summary>
    ''' Pairs a report time and its coverages with a new, empty PositionsCache bound to the given
    ''' trader. The cache is populated afterwards through Positions.
    ''' </summary>
    Private Class ReportPositions
        Public ReadOnly Coverages As BridgeTraderReportCoverages
        Public ReadOnly ReportTime As DateTime
        Public ReadOnly Positions As PositionsCache

        Public Sub New(reportTime As DateTime, coverages As BridgeTraderReportCoverages, ByRef trader As IBridgeTrader)
            Me.ReportTime = reportTime
            Me.Coverages = coverages
            Me.Positions = New PositionsCache(trader)
        End Sub
    End Class

    ''' <summary>
    ''' Immutable pairing of a text with a boolean flag.
    ''' </summary>
    Private Class FlaggedText
        Public ReadOnly Flag As Boolean
        Public ReadOnly Text As String

        Public Sub New(flag As Boolean, text As String)
            Me.Flag = flag
            Me.Text = text
        End Sub
    End Class

    ''' <summary>
    ''' Holds values per option position and integer key, each with an expiry time. Non-option
    ''' positions are never stored and always read as Nothing.
    ''' </summary>
    Private Class ScenarioResultCache
        Private m_Values As Dictionary(Of IBTPosition, Dictionary(Of Integer, TimedValue))

        Public Sub New()
            m_Values = New Dictionary(Of IBTPosition, Dictionary(Of Integer, TimedValue))
        End Sub

        Default Public Property Item(position As IBTPosition, key As Integer) As Double?
            Get
                Dim rv As Double? = Nothing

                ' Reads follow the containment path step by step. A missing position, a missing
                ' key or an expired entry each give Nothing.
                If position.isOption Then
                    If m_Values.ContainsKey(position) Then
                        Dim byKey = m_Values(position)
                        If byKey.ContainsKey(key) Then
                            Dim entry = byKey(key)
                            ' Timestamp holds the expiry time, not the write time. A value written
                            ' at time t reads back until t plus 30 s and as Nothing after that.
                            ' Expired entries are not removed here; they stay in the dictionary
                            ' until overwritten or cleared.
                            If DateTime.UtcNow <= entry.Timestamp Then
                                rv = entry.Value
                            End If
                        End If
                    End If
                End If
                Return rv
            End Get
            Set(value As Double?)
                If position.isOption Then
                    Dim byKey As Dictionary(Of Integer, TimedValue) = Nothing

                    ' An inner dictionary is created for the position even when the value being
                    ' set is Nothing.
                    If Not m_Values.TryGetValue(position, byKey) Then
                        byKey = New Dictionary(Of Integer, TimedValue)
                        m_Values.Add(position, byKey)
                    End If

                    If byKey IsNot Nothing Then
                        ' Assigning Nothing deletes the key's entry instead of storing an empty
                        ' value.
                        If Not value.HasValue Then
                            If byKey.ContainsKey(key) Then
                                byKey.Remove(key)
                            End If
                        Else
                            Dim entry As TimedValue
                            If Not byKey.TryGetValue(key, entry) Then
                                entry = New TimedValue()
                                byKey.Add(key, entry)
                            End If
                            entry.Value = value.GetValueOrDefault
                            ' Each write renews the expiry to 30 seconds from now.
                            entry.Timestamp = DateTime.UtcNow.AddSeconds(30)
                            ' Writing the entry back keeps the stored value current whether
                            ' TimedValue is a class or a structure.
                            byKey(key) = entry
                        End If
                    End If
                End If
            End Set
        End Property
    End Class

End Class
