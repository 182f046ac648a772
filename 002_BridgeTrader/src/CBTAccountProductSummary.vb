' Filters a list of positions down to one transaction type, product and base currency, optionally
' narrowed by book and by put or call, and keeps only filled ones. It then reports premium,
' quantity, cost, P&L, value, greek and average figures over them. The constructor sorts the kept
' positions into one combined list and separate buy and sell lists. Quantity, cost, premium and
' the fill, strike and expiry averages are computed once, on first read, by createSummary under a
' lock. Offset, P&L, value, greek and volatility figures are summed again from the lists on every
' read, so they follow the positions' current values.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Public Class CBTAccountProductSummary
    Implements IBTAccountProductSummary

    ''' <summary>
    ''' Despite its name, holds every kept position, both buys and sells, plus any that are neither
    ''' buy nor sell.
    ''' </summary>
    Private _openBuys As List(Of IBTPosition)
    ''' <summary>
    ''' Buy and sell subsets of _openBuys; a position that is neither buy nor sell appears only in
    ''' _openBuys.
    ''' </summary>
    Private _openBuysOnly As List(Of IBTPosition)
    Private _openSellsOnly As List(Of IBTPosition)

    Private _totalOpenPremiumBuy As Double
    Private _totalOpenPremiumSell As Double
    Private _averageBuy As Double
    Private _averageSell As Double

    ''' <summary>
    ''' Raw Quantity sums without ContractSize; the *Only fields below multiply by ContractSize.
    ''' </summary>
    Private _QuantityBuy As Long
    Private _QuantitySell As Long

    Private _QuantityBuyOnly As Double
    Private _QuantitySellOnly As Double

    Private _TotalOpenCostBuy As Double
    Private _TotalOpenCostSell As Double

    Private _averageStrike As Double
    Private _averageDTE As Double

    ''' <summary>
    ''' Used only as the lock object guarding the one-time summary computation.
    ''' </summary>
    Private _summaryCreated As Object
    ''' <summary>
    ''' Set once createSummary finishes; the lists never change after construction, so the cached
    ''' figures stay valid.
    ''' </summary>
    Private _isSummaryCreated As Boolean

    ''' <summary>
    ''' Passes Nothing for option type and book, so neither narrows the selection.
    ''' </summary>
    Sub New(ByRef positions As List(Of IBTPosition), ByVal baseCurrency As String, ByVal product As String, txnType As BridgeTraderTxnTypes)
        Me.New(positions, baseCurrency, product, txnType, Nothing, Nothing)
    End Sub

    Sub New(ByRef positions As List(Of IBTPosition), ByVal baseCurrency As String, ByVal product As String, txnType As BridgeTraderTxnTypes, ByVal optionType As BridgeTraderOptionType?, ByVal bookType As BridgeTraderBookType?)
        _openBuys = New List(Of IBTPosition)
        _openBuysOnly = New List(Of IBTPosition)
        _openSellsOnly = New List(Of IBTPosition)
        _summaryCreated = New Object
        _isSummaryCreated = False

        Dim ds As IBTOpenPosition
        ' A position is kept only if it passes every nested test in turn: order number,
        ' transaction type, product, filled with matching book, option type, then base currency.
        For Each ds In positions
            If ds.OrderNumber Then
                If (ds.TransactionType = txnType) Then
                    If (ds.Product = product) Then
                        ' With no bookType, If() yields ds.Book and the book test compares Book
                        ' with itself; with a bookType, only that book passes.
                        If (ds.isFilled AndAlso If(bookType, ds.Book) = ds.Book) Then
                            ' No option type keeps puts and calls alike; bPut keeps only isPut
                            ' positions and bCall only isCall ones.
                            If Not optionType.HasValue OrElse (optionType.HasValue AndAlso ((ds.isPut AndAlso optionType = BridgeTraderOptionType.bPut) OrElse (ds.isCall AndAlso optionType = BridgeTraderOptionType.bCall))) Then
                                If (ds.BaseCurrency = baseCurrency) Then
                                    _openBuys.Add(ds)
                                    If (ds.isBuy) Then
                                        _openBuysOnly.Add(ds)
                                    ElseIf (ds.isSell) Then
                                        _openSellsOnly.Add(ds)
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next

        'summary creation ---------------------------------------------------------------------------
        'this will ensure that as the aggregation fuction can be called multiple times
        'it will only call it once if it has been called already

    End Sub
    ''' <summary>
    ''' Computes the cached totals and averages in one pass over all kept positions; each cached
    ''' getter calls it, and only the first call does the work.
    ''' </summary>
    Private Sub createSummary()
        Dim strikeXQuantity, daysXQuantity As Double
        Dim ds As IBTOpenPosition

        ' The lock makes concurrent first readers compute once; Exit Sub inside SyncLock still
        ' releases the lock.
        SyncLock _summaryCreated
            If (_isSummaryCreated) Then Exit Sub
            _QuantityBuyOnly = 0
            _QuantitySellOnly = 0
            _QuantityBuy = 0
            _QuantitySell = 0
            strikeXQuantity = 0
            _TotalOpenCostBuy = 0
            _TotalOpenCostSell = 0
            _totalOpenPremiumBuy = 0
            _totalOpenPremiumSell = 0
            _averageStrike = 0
            _averageDTE = 0
            daysXQuantity = 0

            ' Strike and days are weighted by Quantity*ContractSize for every kept position,
            ' before the buy/sell split.
            For Each ds In _openBuys
                strikeXQuantity += ds.Strike * ds.Quantity * ds.ContractSize
                ' Requires each kept position to be a CBTOpenPosition, since DirectCast throws on
                ' any other type.
                daysXQuantity += (DirectCast(ds, CBTOpenPosition)).DaysToExpire * ds.Quantity * ds.ContractSize
                If (ds.isBuy) Then
                    _QuantityBuyOnly += ds.Quantity * ds.ContractSize
                    _TotalOpenCostBuy += ds.Cost
                    _totalOpenPremiumBuy += ds.Filled * ds.Quantity * ds.ContractSize
                    _QuantityBuy += ds.Quantity
                ElseIf (ds.isSell) Then
                    _QuantitySell += ds.Quantity
                    _QuantitySellOnly += ds.Quantity * ds.ContractSize
                    _TotalOpenCostSell += ds.Cost
                    _totalOpenPremiumSell += ds.Filled * ds.Quantity * ds.ContractSize
                End If
            Next

            ' Average fill is premium divided by scaled quantity: a buy filled at 0.02 for 2
            ' contracts of size 100 gives 4 / 200 = 0.02; zero quantity gives 0.
            If (_QuantityBuyOnly > 0) Then
                _averageBuy = _totalOpenPremiumBuy / _QuantityBuyOnly
            Else
                _averageBuy = 0
            End If
            If (_QuantitySellOnly > 0) Then
                _averageSell = _totalOpenPremiumSell / _QuantitySellOnly
            Else
                _averageSell = 0
            End If
            ' Weighted strike: a buy of 2x100 at 1.10 and a sell of 1x100 at 1.20 give
            ' (220+120)/300 ≈ 1.1333. With no quantity, both averages stay at the 0 set above.
            If (_QuantityBuyOnly + _QuantitySellOnly > 0) Then
                _averageStrike = strikeXQuantity / (_QuantityBuyOnly + _QuantitySellOnly)
                _averageDTE = daysXQuantity / (_QuantityBuyOnly + _QuantitySellOnly)
            End If


            _isSummaryCreated = True
        End SyncLock

    End Sub


    Public ReadOnly Property TotalOpenPremiumBuy As Double Implements IBTAccountProductSummary.TotalOpenPremiumBuy
        Get
            createSummary()
            Return Me._totalOpenPremiumBuy
        End Get
    End Property

    Public ReadOnly Property TotalOpenPremiumSell As Double Implements IBTAccountProductSummary.TotalOpenPremiumSell
        Get
            createSummary()
            Return Me._totalOpenPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Buy and sell premiums are added, not netted; NetOpenPremium below gives the difference.
    ''' </summary>
    ReadOnly Property TotalOpenPremium As Double Implements IBTAccountProductSummary.TotalOpenPremium
        Get
            Return TotalOpenPremiumBuy + TotalOpenPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Offset premium is Offset * Quantity * ContractSize over buys, recomputed on each read rather
    ''' than cached.
    ''' </summary>
    ReadOnly Property TotalOffsetPremiumBuy As Double Implements IBTAccountProductSummary.TotalOffsetPremiumBuy
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openBuysOnly
                total += pos.Offset * pos.Quantity * pos.ContractSize
            Next
            Return total
        End Get
    End Property

    ReadOnly Property TotalOffsetPremiumSell As Double Implements IBTAccountProductSummary.TotalOffsetPremiumSell
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openSellsOnly
                total += pos.Offset * pos.Quantity * pos.ContractSize
            Next
            Return total
        End Get
    End Property

    ReadOnly Property TotalOffsetPremium As Double Implements IBTAccountProductSummary.TotalOffsetPremium
        Get
            Return TotalOffsetPremiumBuy + TotalOffsetPremiumSell
        End Get
    End Property

    ReadOnly Property NetOffsetPremium As Double Implements IBTAccountProductSummary.NetOffsetPremium
        Get
            Return TotalOffsetPremiumBuy - TotalOffsetPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Buy side is offset minus open, while the sell side below is open minus offset: a buy opened
    ''' at premium 4 and offset at 5 gives 1.
    ''' </summary>
    ReadOnly Property NetPremiumBuy As Double Implements IBTAccountProductSummary.NetPremiumBuy
        Get
            Return TotalOffsetPremiumBuy - TotalOpenPremiumBuy
        End Get
    End Property

    ReadOnly Property NetPremiumSell As Double Implements IBTAccountProductSummary.NetPremiumSell
        Get
            Return TotalOpenPremiumSell - TotalOffsetPremiumSell
        End Get
    End Property

    ReadOnly Property NetOpenPremium As Double Implements IBTAccountProductSummary.NetOpenPremium
        Get
            Return TotalOpenPremiumBuy - TotalOpenPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Subtracts the sell-side net from the buy-side net as computed by the two properties above.
    ''' </summary>
    ReadOnly Property NetPremium As Double Implements IBTAccountProductSummary.NetPremium
        Get
            Return NetPremiumBuy - NetPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Uses the ContractSize-scaled quantities, unlike Quantity below, which sums raw contract
    ''' counts.
    ''' </summary>
    ReadOnly Property TotalQuantity As Double Implements IBTAccountProductSummary.TotalQuantity
        Get
            Return TotalQuantityBuy + TotalQuantitySell
        End Get
    End Property

    ReadOnly Property NetTotalQuantity As Double Implements IBTAccountProductSummary.NetTotalQuantity
        Get
            Return (TotalQuantityBuy - TotalQuantitySell)
        End Get
    End Property

    ReadOnly Property TotalQuantityBuy As Double Implements IBTAccountProductSummary.TotalQuantityBuy
        Get
            createSummary()
            Return _QuantityBuyOnly
        End Get
    End Property

    ReadOnly Property TotalQuantitySell As Double Implements IBTAccountProductSummary.TotalQuantitySell
        Get
            createSummary()
            Return _QuantitySellOnly
        End Get
    End Property

    ReadOnly Property AverageBuy As Double Implements IBTAccountProductSummary.AverageBuy
        Get
            createSummary()
            Return _averageBuy
        End Get
    End Property

    ReadOnly Property AverageSell As Double Implements IBTAccountProductSummary.AverageSell
        Get
            createSummary()
            Return _averageSell
        End Get
    End Property

    ''' <summary>
    ''' Difference of the two cached average fills; a side with no quantity contributes 0.
    ''' </summary>
    ReadOnly Property NetAverageFill As Double Implements IBTAccountProductSummary.NetAverageFill
        Get
            Return AverageBuy - AverageSell
        End Get
    End Property

    ReadOnly Property TotalOpenCostBuy As Double Implements IBTAccountProductSummary.TotalOpenCostBuy
        Get
            createSummary()
            Return _TotalOpenCostBuy
        End Get
    End Property

    ReadOnly Property TotalOpenCostSell As Double Implements IBTAccountProductSummary.TotalOpenCostSell
        Get
            createSummary()
            Return _TotalOpenCostSell
        End Get
    End Property

    ''' <summary>
    ''' Adds magnitudes: a buy cost of 500 and a sell cost of -300 give 800 here, while NetCost
    ''' gives 200.
    ''' </summary>
    ReadOnly Property TotalOpenCost As Double Implements IBTAccountProductSummary.TotalOpenCost
        Get
            Return Math.Abs(TotalOpenCostBuy) + Math.Abs(TotalOpenCostSell)
        End Get
    End Property


    ReadOnly Property NetCost As Double Implements IBTAccountProductSummary.NetCost
        Get
            Return TotalOpenCostBuy + TotalOpenCostSell
        End Get
    End Property

    ''' <summary>
    ''' Sums PnL over every kept position, including any that are neither buy nor sell, so it need
    ''' not equal NetPNLBuy + NetPNLSell.
    ''' </summary>
    ReadOnly Property NetPNL As Double Implements IBTAccountProductSummary.NetPNL
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openBuys
                total += pos.PnL
            Next
            Return total
        End Get
    End Property

    ReadOnly Property NetPNLBuy As Double Implements IBTAccountProductSummary.NetPNLBuy
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openBuysOnly
                total += pos.PnL
            Next
            Return total
        End Get
    End Property

    ReadOnly Property NetPNLSell As Double Implements IBTAccountProductSummary.NetPNLSell
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openSellsOnly
                total += pos.PnL
            Next
            Return total
        End Get
    End Property

    ''' <summary>
    ''' Sums each buy's Value on every read; the sell counterpart below does the same over sells.
    ''' </summary>
    ReadOnly Property TotalUnrealizedValueBuy As Double Implements IBTAccountProductSummary.TotalUnrealizedValueBuy
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openBuysOnly
                total += pos.Value
            Next
            Return total
        End Get
    End Property

    ReadOnly Property TotalUnrealizedValueSell As Double Implements IBTAccountProductSummary.TotalUnrealizedValueSell
        Get
            Dim total As Double, pos As IBTOpenPosition
            For Each pos In Me._openSellsOnly
                total += pos.Value
            Next
            Return total
        End Get
    End Property

    ReadOnly Property NetUnrealizedValue As Double Implements IBTAccountProductSummary.NetUnrealizedValue
        Get
            Return TotalUnrealizedValueBuy - TotalUnrealizedValueSell
        End Get
    End Property

    ''' <summary>
    ''' Sums the requested greek over every kept position as each position reports it, with no extra
    ''' weighting by quantity.
    ''' </summary>
    Function TotalGreek(ByVal greekType As GreekValueTypes) As Double Implements IBTAccountProductSummary.TotalGreek
        Dim total As Double, pos As IBTOpenPosition
        For Each pos In Me._openBuys
            total += pos.GreekData(greekType)
        Next
        Return total
    End Function

    ''' <summary>
    ''' Divides the greek total by the ContractSize-scaled TotalQuantity, and returns 0 when there
    ''' is no quantity.
    ''' </summary>
    Function AverageGreek(ByVal greekType As GreekValueTypes) As Double Implements IBTAccountProductSummary.AverageGreek
        Dim total As Double
        total = TotalGreek(greekType)
        If (TotalQuantity > 0) Then
            AverageGreek = total / TotalQuantity
        Else : AverageGreek = 0
        End If
    End Function

    ReadOnly Property AverageStrike As Double Implements IBTAccountProductSummary.AverageStrike
        Get
            createSummary()
            Return _averageStrike
        End Get
    End Property

    ReadOnly Property AverageDaysToExpire As Double Implements IBTAccountProductSummary.AverageDaysToExpire
        Get
            createSummary()
            Return _averageDTE
        End Get
    End Property

    ReadOnly Property AverageOffsetVolatility As Double Implements IBTAccountProductSummary.AverageOffsetVolatility
        Get
            Dim total As Double
            Dim pos As IBTOpenPosition

            For Each pos In _openBuys
                total += CType(pos, CBTOpenPosition).OffsetVolatility * pos.Quantity * pos.ContractSize
            Next
            If TotalQuantity > 0 Then
                Return total / TotalQuantity
            Else
                Return 0
            End If

        End Get
    End Property

    ''' <summary>
    ''' Taken from the first kept position, which matches the constructor's product filter; with
    ''' nothing kept, it is the empty string.
    ''' </summary>
    Public ReadOnly Property Product As String Implements IBTAccountProductSummary.Product
        Get
            If _openBuys.Count > 0 Then
                Return _openBuys.First.Product
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the Long raw contract count as Double, without ContractSize.
    ''' </summary>
    ReadOnly Property QuantityBuy As Double Implements IBTAccountProductSummary.QuantityBuy
        Get
            createSummary()
            Return _QuantityBuy
        End Get
    End Property

    ReadOnly Property QuantitySell As Double Implements IBTAccountProductSummary.QuantitySell
        Get
            createSummary()
            Return _QuantitySell
        End Get
    End Property

    ''' <summary>
    ''' Unlike TotalQuantity, adds raw counts: 2 buys and 1 sell of size 100 give 3 here but 300
    ''' there.
    ''' </summary>
    ReadOnly Property Quantity As Double Implements IBTAccountProductSummary.Quantity
        Get
            Return QuantityBuy + QuantitySell
        End Get
    End Property

    ReadOnly Property NetQuantity As Double Implements IBTAccountProductSummary.NetQuantity
        Get
            Return QuantityBuy - QuantitySell
        End Get
    End Property

    ''' <summary>
    ''' With no kept positions, Nothing yields the enum's default value.
    ''' </summary>
    ReadOnly Property TransactionType As BridgeTraderTxnTypes Implements IBTAccountProductSummary.TransactionType
        Get
            If _openBuys.Count > 0 Then
                Return _openBuys.First.TransactionType
            Else
                Return Nothing
            End If
        End Get
    End Property

    ReadOnly Property BaseCurrency As String Implements IBTAccountProductSummary.BaseCurrency
        Get
            If _openBuys.Count > 0 Then
                Return _openBuys.First.BaseCurrency
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the first kept position's rate is reported; other positions' rates are not consulted.
    ''' </summary>
    ReadOnly Property OffsetExchangeRate As Double Implements IBTAccountProductSummary.OffsetExchangeRate
        Get
            If _openBuys.Count > 0 Then
                Return CType(_openBuys.First, IBTOpenPosition).OffsetExchangeRate
            Else
                Return 0
            End If
        End Get
    End Property

End Class
