' Builds per-product position summaries for the account, looks up margin percentages and exchange
' rates through the trader in m_btl, and provides a balance view that implements
' IBTAccountBalanceInfo. GetPositionsSummary locks the open-positions container, selects one
' product's positions and passes them to BuildPositionsSummary to aggregate. A balance view starts
' from the trader's defaults, a four-value AccountBalanceSnapshot and an optional list of
' positions. CreateWithAdjustments then copies that view and layers balance, margin and extra
' adjustments on top. EndBalance, InitialMargin and CashExcess are worked out from the stored base
' values plus those adjustments each time they are read.
#Region "Imports"
Imports System.Linq
Imports SynchronizerInterfaces
Imports MidebexLogger
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports FxBRemotingClient
Imports Synchronizer
Imports System.Runtime.Remoting.Channels
#End Region

Partial Public Class CBTAccount
    Implements IBTAccount

#Region "Online Update events"
    ''' <summary>
    ''' Several members cast this to CBridgeTrader with CType, so any other IBridgeTrader
    ''' implementation makes them throw InvalidCastException.
    ''' </summary>
    Protected m_btl As IBridgeTrader

    ''' <summary>
    ''' Empty hook that derived classes can override to receive computed margin scenario data.
    ''' </summary>
    Protected Overridable Sub OnMarginCalculated(mgnData As MarginScenarioDataRowCollection)
    End Sub

    ''' <summary>
    ''' The config key and default depend on the symbol's IsG10 flag: G10 symbols use
    ''' MarginPercentFX with 15 passed as the default, and all others use MarginPercentFutures with
    ''' 20.
    ''' </summary>
    Private Function GetMarginPercent(ByVal p_iId As Integer, ByVal p_sSymbol As String) As Double

        Dim l_instr As ISymbol = CType(Me.m_btl, CBridgeTrader).Symbols(p_sSymbol)
        Dim l_sCfg As String = "MarginPercentFutures"
        Dim l_dDefault As Double = 20

        If l_instr.IsG10 Then
            l_sCfg = "MarginPercentFX"
            l_dDefault = 15
        End If

        Return Me.m_btl.RemotingClient.Configuration.GetConfigurationDouble(p_iId, p_sSymbol, "PrintTraceInformation", l_sCfg, l_dDefault)

    End Function

#End Region

    Public Function GetPositionsSummary(ByVal Product As String) As PositionsSummary
        Dim l_summary As PositionsSummary
        Dim l_container = OpenPositionsContainer

        If l_container IsNot Nothing Then
            ' The lock is held for the whole aggregation, not just the lookup, because Cast is
            ' lazy and the positions are only enumerated inside BuildPositionsSummary.
            SyncLock l_container.SyncRoot
                ' Cast throws InvalidCastException if the container returns an element that is not
                ' an IBTOpenPosition.
                Dim l_positions As IEnumerable(Of IBTOpenPosition) = CType(l_container.GetByProduct(Product), IEnumerable).Cast(Of IBTOpenPosition)()
                l_summary = BuildPositionsSummary(l_positions, Product)
            End SyncLock
        Else
            l_summary = Nothing
        End If

        Return l_summary
    End Function

    ''' <summary>
    ''' Aggregates quantities, the spot average fill, short-option totals and the latest fill or
    ''' underlying price. l_dtLast doubles as a sentinel: once a NewOrder position sets it to
    ''' 9/9/9999, the "latest order" branch below never runs again, so the new order's price and
    ''' rate win.
    ''' </summary>
    Private Shared Function BuildPositionsSummary(ByRef p_Positions As IEnumerable(Of IBTOpenPosition), ByVal Product As String) As PositionsSummary
        Dim l_summary As PositionsSummary
        Dim l_dblFillTotal As Double
        Dim l_lLastOrderNumber As Long
        Dim l_lQty As Long
        Dim l_pos As CBTPosition
        Dim l_dtLast As Date = #1/1/1000#

        For Each p As IBTOpenPosition In p_Positions
            If CType(p, CBTOpenPosition).NewOrder Then
                If Not p.isSpot Then
                    ' For non-spot new orders the underlying spot price is reported; spot new
                    ' orders use the requested price, with 0 when none is set.
                    l_summary.LastFillOrUnderlying = CType(p, CBTOpenPosition).underlying_spot_price
                Else
                    l_summary.LastFillOrUnderlying = p.RequestedPrice.GetValueOrDefault()
                End If
                l_summary.LastExchangeRate = p.OpenExchangeRate
                l_dtLast = #9/9/9999#
            End If

            l_lQty = p.Quantity
            ' A close counts the quantity left on the closed position, e.g. closing 4 of a 10-lot
            ' position contributes 6.
            If p.isClose Then
                l_lQty = CType(p, CBTPosition).PositionBeingClosed.Quantity - p.Quantity
            End If

            ' l_pos is the position whose fill and side are used: the open itself, or for anything
            ' not flagged open, the position it closes.
            If p.isOpen Then
                l_pos = CType(p, CBTPosition)
            Else
                l_pos = CType(CType(p, CBTPosition).PositionBeingClosed, CBTPosition)
            End If

            If Not p.isOption Then
                l_summary.NonOptionQty += l_lQty
            End If

            ' Spot positions add both lots and lots times contract size, and accumulate quantity
            ' times fill so the average can be weighted below.
            If p.isSpot Then
                l_summary.OpenSpotQty += l_lQty
                l_summary.OpenSpotQtyTotal += l_lQty * p.ContractSize
                l_dblFillTotal += l_lQty * l_pos.Filled
            ElseIf p.isOption Then
                ' Only short options are accumulated; the premium is CashPnL of the source
                ' position at its own fill and open exchange rate for the counted quantity.
                If l_pos.isSell Then
                    l_summary.OptionShortQty += l_lQty
                    l_summary.OptionShortQtyTotal += l_lQty * p.ContractSize
                    l_summary.OptionShortPremiumPaid += l_pos.CashPnL(l_pos.Filled, l_pos.OpenExchangeRate, l_lQty)
                End If
            End If

            ' A position replaces the current latest only if its date is later and its order
            ' number is also higher. For example, after date D1 with order 5, a later D2 with
            ' order 3 is skipped.
            If l_dtLast < #9/9/9999# And p.OrderDate > l_dtLast And p.OrderNumber > l_lLastOrderNumber Then
                l_dtLast = p.OrderDate
                l_lLastOrderNumber = p.OrderNumber
                l_summary.LastExchangeRate = p.OpenExchangeRate
                If p.isOption Then
                    l_summary.LastFillOrUnderlying = CType(p, CBTOpenPosition).underlying_spot_price
                Else
                    l_summary.LastFillOrUnderlying = p.Filled
                End If
            End If
        Next

        ' Weighted average, e.g. 3 lots at 100 and 1 lot at 104 give 404 / 4 = 101. With no spot
        ' quantity the average is 0 rather than NaN from dividing by zero.
        If l_summary.OpenSpotQty <> 0 Then
            l_summary.SpotAverageFill = l_dblFillTotal / l_summary.OpenSpotQty
        Else
            l_summary.SpotAverageFill = 0
        End If

        Return l_summary
    End Function

    ''' <summary>
    ''' Any failure, including a missing rate, reaches the caller as "Error pricing product", with
    ''' the original cause kept in InnerException; only the Mid price is returned.
    ''' </summary>
    Private Function GetExchangeRateMid( _
        ByVal p_sProduct As String, ByVal p_sBaseCurrency As String) As Double

        Dim l_dbl As FxBPricesInterfaces.IPrices
        Try
            l_dbl = GetExchangeRate(p_sProduct, p_sBaseCurrency)
            If l_dbl Is Nothing Then
                Throw New Exception("Execution Rate not available")
            End If
        Catch ex As Exception
            Throw New Exception("Error pricing product", ex)
        End Try
        Return l_dbl.PriceData(FxBPricesInterfaces.PriceValueTypes.Mid)

    End Function

    ''' <summary>
    ''' Overridable so derived classes can supply rates; the rate is requested as of the trader's
    ''' server time.
    ''' </summary>
    Protected Overridable Function GetExchangeRate(ByVal Product As String, ByVal BaseCurrency As String) As IPrices
        Return CType(m_btl, CBridgeTrader).BTConnector.GetExchangeRate(Product, BaseCurrency, m_btl.ServerDateTime)
    End Function

    ''' <summary>
    ''' Stamps this account onto the caller's event args before raising, so handlers can tell which
    ''' account changed.
    ''' </summary>
    Private Sub RaiseAccountUpdate(ByVal e As accountUpdateEventArgs)
        e.Account = Me
        OnUpdate(e)
    End Sub

    ''' <summary>
    ''' Copies four Double values out of a position when constructed, so later changes to that
    ''' position do not alter the snapshot.
    ''' </summary>
    Private Class AccountBalanceSnapshot
        Private m_dblInitialMargin As Double
        Private m_dblCreditLine As Double
        Private m_dblMultiplier As Double
        Private m_dblEndBalance As Double

        Public Sub New(ByVal p_Position As CBTPosition)
            m_dblInitialMargin = p_Position.TotalInitialMargin
            m_dblCreditLine = p_Position.CreditLine
            m_dblMultiplier = p_Position.Multiplier
            m_dblEndBalance = p_Position.EndBalance
        End Sub

        Public ReadOnly Property InitialMargin As Double
            Get
                Return m_dblInitialMargin
            End Get
        End Property

        Public ReadOnly Property CreditLine As Double
            Get
                Return m_dblCreditLine
            End Get
        End Property

        Public ReadOnly Property Multiplier As Double
            Get
                Return m_dblMultiplier
            End Get
        End Property

        Public ReadOnly Property EndBalance As Double
            Get
                Return m_dblEndBalance
            End Get
        End Property
    End Class

    Partial Private Class CBTAccountBalanceInfo
        Implements IBTAccountBalanceInfo

        Private ReadOnly m_Trader As IBridgeTrader
        Private ReadOnly m_Positions As List(Of IBTPosition)
        ''' <summary>
        ''' Product names seen in the positions; ContainsProduct checks against this set.
        ''' </summary>
        Private ReadOnly m_Products As HashSet(Of String) 'a HashSet removes duplicates
        Private ReadOnly m_ProductAdjustments As Dictionary(Of String, Double)
        ''' <summary>
        ''' Base end balance and initial margin come from the snapshot; adjustments are applied on
        ''' top of them in the property getters.
        ''' </summary>
        Private ReadOnly m_dblEndBalance As Double
        Private ReadOnly m_dblInitialMargin As Double
        Private ReadOnly m_iDecimals As Integer
        Private ReadOnly m_dblMarginPercentMaintenance As Double
        Private m_dblExtraAdjustment As Double
        Private m_dblBalanceAdjustment As Double
        Private m_dblMarginAdjustment As Double
        Private m_sAccountNumber As String
        Private m_dblCreditLine As Double
        Private m_dblMultiplier As Double
        Private m_sBaseCurrency As String

        ''' <summary>
        ''' Without positions or a snapshot, all balances stay 0, and the account number falls back
        ''' to the trader's UserID if the argument is null or empty.
        ''' </summary>
        Public Sub New(
            ByVal p_Trader As IBridgeTrader,
            ByVal p_sAccountNumber As String)
            Me.New(p_Trader, CType(Nothing, IEnumerable(Of IBTPosition)), p_sAccountNumber, CType(Nothing, AccountBalanceSnapshot))
        End Sub

        ''' <summary>
        ''' Passes no account number, so it comes from the first position or else from the trader's
        ''' UserID.
        ''' </summary>
        Public Sub New(
            ByVal p_Trader As IBridgeTrader,
            ByVal p_Positions As IEnumerable(Of IBTPosition),
            ByVal p_Snapshot As AccountBalanceSnapshot)
            Me.New(p_Trader, p_Positions, Nothing, p_Snapshot)
        End Sub

        Private Sub New( _
            ByVal p_Trader As IBridgeTrader, _
            ByVal p_Positions As IEnumerable(Of IBTPosition), _
            ByVal strAccountNumber As String, _
            ByVal p_Snapshot As AccountBalanceSnapshot)
            m_Positions = New List(Of IBTPosition)()
            m_Products = New HashSet(Of String)
            m_ProductAdjustments = New Dictionary(Of String, Double)
            m_dblEndBalance = 0R
            m_dblInitialMargin = 0R
            m_dblExtraAdjustment = 0R
            m_dblBalanceAdjustment = 0R
            m_dblMarginAdjustment = 0R
            m_dblCreditLine = 0R
            m_dblMultiplier = 0R
            m_Trader = p_Trader

            ' Precedence: an explicit account number, else the trader's UserID; both are
            ' overridden below by the first position's account number and base currency.
            m_sAccountNumber = If(Not String.IsNullOrEmpty(strAccountNumber), strAccountNumber, p_Trader.UserID)
            m_sBaseCurrency = p_Trader.BaseCurrency
            m_dblMarginPercentMaintenance = p_Trader.MarginPercentMaintenance

            If p_Snapshot IsNot Nothing Then

                m_dblCreditLine = p_Snapshot.CreditLine
                m_dblEndBalance = p_Snapshot.EndBalance
                m_dblInitialMargin = p_Snapshot.InitialMargin
                m_dblMultiplier = p_Snapshot.Multiplier

            End If

            If p_Positions IsNot Nothing AndAlso p_Positions.Any Then

                Dim l_bAccountSet As Boolean = False

                ' Each element is converted to IBTOpenPosition, so a position that does not
                ' implement it throws InvalidCastException.
                For Each p As IBTOpenPosition In p_Positions
                    m_Positions.Add(p)
                    m_Products.Add(p.Product)
                    If Not l_bAccountSet Then
                        m_sAccountNumber = p.AccountNumber
                        m_sBaseCurrency = p.BaseCurrency
                        l_bAccountSet = True
                    End If
                Next

            End If

            ' Must run after the base currency is settled, so the decimals follow the first
            ' position's currency rather than the trader's.
            m_iDecimals = CType(p_Trader, CBridgeTrader).GetCurrencyDecimals(Me.BaseCurrency)

        End Sub

        ''' <summary>
        ''' Shares the source's positions list and products set by reference, so both instances see
        ''' the same positions. Adjustments start at 0 with a fresh product-adjustment dictionary.
        ''' </summary>
        Private Sub New(ByVal p_Source As CBTAccountBalanceInfo)
            m_Positions = New List(Of IBTPosition)()
            m_Products = New HashSet(Of String)
            m_ProductAdjustments = New Dictionary(Of String, Double)

            m_dblEndBalance = 0R
            m_dblInitialMargin = 0R
            m_dblExtraAdjustment = 0R
            m_dblBalanceAdjustment = 0R
            m_dblMarginAdjustment = 0R
            m_dblCreditLine = 0R
            m_dblMultiplier = 0R

            m_Trader = p_Source.m_Trader
            m_Positions = p_Source.m_Positions
            m_Products = p_Source.m_Products
            m_sAccountNumber = p_Source.AccountNumber
            m_sBaseCurrency = p_Source.BaseCurrency
            m_iDecimals = p_Source.m_iDecimals
            m_dblMarginPercentMaintenance = p_Source.m_dblMarginPercentMaintenance

            m_dblCreditLine = p_Source.CreditLine
            ' Raw fields are copied rather than the EndBalance and InitialMargin properties, so
            ' the source's adjustments are not folded into the new base values.
            m_dblEndBalance = p_Source.m_dblEndBalance
            m_dblInitialMargin = p_Source.m_dblInitialMargin
            m_dblMultiplier = p_Source.Multiplier

        End Sub

        ''' <summary>
        ''' The copy starts with zero adjustments, so these values replace any adjustments on this
        ''' instance rather than adding to them. Product adjustments are copied entry by entry, so
        ''' later changes to the caller's dictionary do not reach the result.
        ''' </summary>
        Friend Function CreateWithAdjustments(ByVal p_dblBalanceAdjustment As Double, ByVal p_dblMarginAdjustment As Double, ByVal p_dblExtraAdjustment As Double, ByVal p_ProductAdjustments As Dictionary(Of String, Double)) As IBTAccountBalanceInfo

            Dim l_acc As New CBTAccountBalanceInfo(Me) With {
                .m_dblBalanceAdjustment = p_dblBalanceAdjustment,
                .m_dblMarginAdjustment = p_dblMarginAdjustment,
                .m_dblExtraAdjustment = p_dblExtraAdjustment}

            If p_ProductAdjustments IsNot Nothing Then
                For Each l_prw As KeyValuePair(Of String, Double) In p_ProductAdjustments
                    l_acc.m_ProductAdjustments(l_prw.Key) = l_prw.Value
                Next
            End If

            Return l_acc

        End Function

        Private ReadOnly Property AccountNumber As String Implements IBTAccountBalanceInfo.AccountNumber
            Get
                Return m_sAccountNumber
            End Get
        End Property

        Private ReadOnly Property CashExcess As Double Implements IBTAccountBalanceInfo.CashExcess
            Get
                ' Example: base balance 1000 with adjustment 50 gives 1050; margin 300 with
                ' adjustment -400 is clamped to 0; so the excess is 1050.
                Return modBridgeTraderHelper.Round(EndBalance - InitialMargin, m_iDecimals)
            End Get
        End Property

        Private ReadOnly Property CreditLine As Double Implements IBTAccountBalanceInfo.CreditLine
            Get
                Return m_dblCreditLine
            End Get
        End Property

        Private ReadOnly Property EndBalance As Double Implements IBTAccountBalanceInfo.EndBalance
            Get
                ' Only the adjustment is rounded to the currency's decimals; the base balance is
                ' added as stored.
                Return m_dblEndBalance + modBridgeTraderHelper.Round(BalanceAdjustment, m_iDecimals)
            End Get
        End Property

        Private ReadOnly Property InitialMargin As Double Implements IBTAccountBalanceInfo.InitialMargin
            Get
                ' A negative margin adjustment can reduce margin to 0 but never below it.
                Return Math.Max(0, m_dblInitialMargin + MarginAdjustment)
            End Get
        End Property

        Private Function ContainsProduct(ByVal Product As String) As Boolean Implements IBTAccountBalanceInfo.ContainsProduct
            Return m_Products.Contains(Product)
        End Function

        ''' <summary>
        ''' Returns a new AccountLiquidityInfo built from this instance on every call.
        ''' </summary>
        Private Function GetCurrentLiquidityInfo() As IAccountLiquidityInfo Implements IBTAccountBalanceInfo.GetCurrentLiquidityInfo
            Return New AccountLiquidityInfo(Me)
        End Function

        Private ReadOnly Property Multiplier As Double Implements IBTAccountBalanceInfo.Multiplier
            Get
                Return m_dblMultiplier
            End Get
        End Property

        Private ReadOnly Property BaseCurrency As String Implements IBTAccountBalanceInfo.BaseCurrency
            Get
                Return m_sBaseCurrency
            End Get
        End Property

    End Class

End Class
