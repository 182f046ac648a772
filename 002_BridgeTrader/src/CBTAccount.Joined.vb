Imports System.Xml.Serialization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

''' <summary>
''' The account as the program sees it (IBTAccount): its positions, loaded from the site's
''' positions page into the positions cache, its balances, summaries and margin. An account that
''' another account's rows already hold (a group's member) reads its part of them.
''' </summary>
Partial Public Class CBTAccount
    Implements IDisposable

    ''' <summary>The site page that lists an account's positions (see XmlOpenPositions).</summary>
    Public Const POSITIONS_SU As String = "positions"

    Private ReadOnly mAccountNumber As String
    Private mPositions As PositionsCache

    Public Event Update(e As accountUpdateEventArgs) Implements IBTAccount.Update

    Public Sub New(ByVal accountNumber As String, ByVal trader As IBridgeTrader)
        mAccountNumber = accountNumber
        m_btl = trader
    End Sub

    Public Sub New(ByVal accountNumber As String, ByVal holder As CBTAccount)
        Me.New(accountNumber, holder.m_btl)
        mPositions = holder.OpenPositionsContainer.CreateCache(accountNumber)
    End Sub

    Public ReadOnly Property AccountNumber As String Implements IBTAccount.AccountNumber
        Get
            Return mAccountNumber
        End Get
    End Property

    ''' <summary>The positions, loaded on first use.</summary>
    Private ReadOnly Property OpenPositionsContainer As PositionsCache
        Get
            If mPositions Is Nothing Then Reload()
            Return mPositions
        End Get
    End Property

    ''' <summary>True when this account's rows hold accountNumber's.</summary>
    Public Function HasAccount(ByVal accountNumber As String) As Boolean
        Return mPositions IsNot Nothing AndAlso mPositions.ContainsAccount(accountNumber)
    End Function

    ''' <summary>
    ''' Reads the account's rows from the site and raises Update; a failure is handed on in the
    ''' event and leaves the positions as they were.
    ''' </summary>
    Public Sub Reload() Implements IBTAccount.Reload
        Dim e As New accountUpdateEventArgs With {.ReloadReason = "reload"}
        Try
            Load(m_btl.GetPage(POSITIONS_SU, "sessionid=" & m_btl.SessionID & "&account=" & mAccountNumber))
        Catch ex As Exception
            e.Exception = ex
            If mPositions Is Nothing Then mPositions = New PositionsCache(m_btl)
        End Try
        RaiseAccountUpdate(e)
    End Sub

    ''' <summary>
    ''' Puts the rows of the site's reply (the positions of this account and of those it holds) in
    ''' a new cache.
    ''' </summary>
    Friend Sub Load(ByVal reply As String)
        Dim cache As New PositionsCache(m_btl)
        For Each row As IBTPosition In CType(DeserializeXmlSerializer(reply, GetType(XmlOpenPositions)), XmlOpenPositions).Rows
            cache.AddPosition(row)
        Next
        mPositions = cache
    End Sub

    Protected Overridable Sub OnUpdate(ByVal e As accountUpdateEventArgs)
        RaiseEvent Update(e)
    End Sub

    ''' <summary>The balance of each account the rows hold.</summary>
    Public Function Balances() As ArrayList Implements IBTAccount.Balances
        Dim result As New ArrayList
        Dim container = OpenPositionsContainer
        SyncLock container.SyncRoot
            For Each account As String In container.GetAccountNumbers()
                result.Add(container.GetAccountBalance(account))
            Next
        End SyncLock
        Return result
    End Function

    ''' <summary>Every order and position row.</summary>
    Public Function OpenPositions() As ArrayList Implements IBTAccount.OpenPositions
        Return New ArrayList(OpenPositionsContainer.GetOrderPositions())
    End Function

    ''' <summary>The group orders, one position per group with the members' quantities summed.</summary>
    Public Function GroupPositions() As ArrayList Implements IBTAccount.GroupPositions
        Return New ArrayList(OpenPositionsContainer.GetOpenPositions())
    End Function

    Public Function OpenPosition(ByVal orderNumber As Long) As IBTOpenPosition Implements IBTAccount.OpenPosition
        Return OpenPositionsContainer.GetPositionByOrder(orderNumber)
    End Function

    Public Function OpenPositionByPositionNumber(ByVal positionNumber As Long) As IBTOpenPosition Implements IBTAccount.OpenPositionByPositionNumber
        Return OpenPositionsContainer.GetOrderPositions().OfType(Of IBTOpenPosition).FirstOrDefault(Function(p) p.PositionNumber = positionNumber)
    End Function

    Public Function OpenPositionByGroupOrderNumber(ByVal groupOrderNumber As Long, ByVal accountNumber As String) As IBTOpenPosition Implements IBTAccount.OpenPositionByGroupOrderNumber
        Return OpenPositionsContainer.GetOrderPositions().OfType(Of IBTOpenPosition).FirstOrDefault(Function(p) p.GroupOrderNumber = groupOrderNumber AndAlso p.AccountNumber = accountNumber)
    End Function

    ''' <summary>
    ''' The closed and cancelled orders of the coverage (CoverageForwardClosedAll, ...Today or
    ''' ...NoTrade) about anchorDate, as the site's positions page lists them.
    ''' </summary>
    Public Function ClosedCancelledPositions(ByVal anchorDate As Date, ByVal coverage As BridgeTraderReportCoverages) As ArrayList Implements IBTAccount.ClosedCancelledPositions
        Dim reply As String = m_btl.GetPage(POSITIONS_SU, "sessionid=" & m_btl.SessionID & "&account=" & mAccountNumber & "&closed=1&from=" & anchorDate.ToString("yyyyMMdd") & "&coverage=" & coverage.ToString())
        Dim rows As List(Of CBTPosition) = CType(DeserializeXmlSerializer(reply, GetType(XmlPositions)), XmlPositions).Rows
        For Each row As CBTPosition In rows
            row.BTL = m_btl
        Next
        Return New ArrayList(rows)
    End Function

    ''' <summary>A summary per spot product of the account's positions.</summary>
    Public ReadOnly Property SpotSummaries As List(Of IBTAccountProductSummary) Implements IBTAccount.SpotSummaries
        Get
            Dim result As New List(Of IBTAccountProductSummary)
            Dim container = OpenPositionsContainer
            SyncLock container.SyncRoot
                For Each product As String In container.GetSpotProducts()
                    Dim positions As List(Of IBTPosition) = container.GetByProduct(product).ToList()
                    result.Add(New CBTAccountProductSummary(positions, positions(0).BaseCurrency, product, BridgeTraderTxnTypes.SpotTrade))
                Next
            End SyncLock
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The margin of the account's filled positions in product, and of the new orders given, priced
    ''' with the account's company prices for it around the underlying price (see CalculateSpanMargin).
    ''' </summary>
    Public Function ProductMargin(ByVal product As String, ByVal prices As ICompanyPrices, ByVal underlying As Double, Optional ByVal newOrders As IEnumerable(Of IBTOpenPosition) = Nothing) As Double
        Dim container = OpenPositionsContainer
        Dim positions As List(Of IBTOpenPosition)
        SyncLock container.SyncRoot
            positions = container.GetByProduct(product).OfType(Of IBTOpenPosition).Where(Function(p) p.isFilled AndAlso p.AccountNumber = mAccountNumber).ToList()
        End SyncLock
        If newOrders IsNot Nothing Then positions.AddRange(newOrders)
        Return CalculateSpanMargin(m_btl.SessionID, positions, prices, underlying)
    End Function

    ''' <summary>
    ''' The account's balance as it would stand with the orders filled: its initial margin raised
    ''' by what they add to the margin of their products, each order taken as a new position of the
    ''' account (named as positions are, by the long name) at the product's mid price now, an option at its premium
    ''' (vanilla, as the server takes an option order that names no strategy).
    ''' </summary>
    Public Function BalanceWithOrders(ByVal orders As IEnumerable(Of IOrderOpen)) As IBTAccountBalanceInfo
        Dim added As Double = 0
        For Each product As IGrouping(Of String, IOrderOpen) In orders.GroupBy(Function(o) o.Symbol)
            Dim prices As ICompanyPrices = CType(m_btl, CBridgeTrader).BTConnector.AccountCompanyPrices(mAccountNumber, product.Key)
            Dim underlying As Double = prices.Prices.PriceData(PriceValueTypes.Mid)
            Dim newOrders As List(Of IBTOpenPosition) = product.Select(Function(o) NewOrderPosition(o, prices, underlying)).ToList()
            added += ProductMargin(prices.Symbol.SymbolLongName, prices, underlying, newOrders) - ProductMargin(prices.Symbol.SymbolLongName, prices, underlying)
        Next
        Dim balance As CBTAccountBalanceInfo = CType(OpenPositionsContainer.GetAccountBalance(mAccountNumber), CBTAccountBalanceInfo)
        Return balance.CreateWithAdjustments(0, added, 0, Nothing)
    End Function

    Private Function NewOrderPosition(ByVal order As IOrderOpen, ByVal prices As ICompanyPrices, ByVal underlying As Double) As IBTOpenPosition
        Dim position As New CBTOpenPosition With {.NewOrder = True, .ReferenceOrder = order, .BTL = m_btl, .account_number = mAccountNumber,
            .product = prices.Symbol.SymbolLongName, .base_currency = m_btl.BaseCurrency, .txn_type = BridgeTraderTxnTypes.SpotTrade,
            .buy_sell = If(order.BuyIndicator = BridgeTraderBuyIndicator.Buy, "B", "S"), .open_close = "O", .status = "F", .qty = order.Quantity,
            .contract_size = If(order.ContractSizeOverride, prices.Settings.GetSAMData(SAMDataValues.lotSizeShares)),
            .underlying_spot_price = underlying, .requested_price = underlying, .fill_price = underlying, .order_date = m_btl.ServerDateTime()}
        Dim optionOrder As IOrderOpenOption = TryCast(order, IOrderOpenOption)
        If optionOrder IsNot Nothing Then
            position.txn_type = BridgeTraderTxnTypes.OptionTrade
            position.option_type = optionOrder.OptionType
            position.strike_price = optionOrder.Strike
            position.option_strategy = If(optionOrder.Strategy = OptionStrategies.None, OptionStrategies.Vanilla, optionOrder.Strategy)
            position.expireDateStr = optionOrder.ExpireDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture)
            position.fill_price = position.OptionQuote.PriceData(If(position.isBuy, PriceValueTypes.Ask, PriceValueTypes.Bid))
        End If
        Return position
    End Function

    ''' <summary>The volatility scan range of the margin scenarios, in percent (setting "Volatility Scan Percent").</summary>
    Private Function GetVolatilityScanPercent(ByVal accountNumber As Integer, ByVal product As String) As Double
        Return m_btl.RemotingClient.Configuration.GetConfigurationDouble(accountNumber, product, "Volatility Scan Percent", "", 25)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mPositions = Nothing
    End Sub

    ''' <summary>What the margin scenarios price a position with.</summary>
    Private Class SpanPositionData
        Public Quote As IOptionQuote
        Public Strategy As OptionStrategies
        Public Position As IBTOpenPosition
        Public ClosingQty As Long
        Public BasePrice As Double
        Public BaseVolatility As Double
        Public VolatilityShift As Double
        Public DomesticInterest As Double
        Public ForeignInterest As Double
    End Class

    Partial Public Class XmlPositions
        <XmlElement("row")> Public Rows As List(Of CBTPosition)
    End Class

    Partial Public Class XmlOpenPositions
        <XmlElement("row")> Public Rows As List(Of CBTOpenPosition)
    End Class

End Class
