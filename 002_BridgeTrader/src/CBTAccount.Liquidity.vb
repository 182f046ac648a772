' Builds the liquidity and margin view of an account and writes it to XML, and holds a few cache
' and key helper types. ExportXMLNode reads the account's balance figures and gets an
' AccountLiquidityInfo snapshot through GetCurrentLiquidityInfo. The snapshot starts from
' EndBalance plus the extra adjustment and adds the day cash PnL of filled spot positions and the
' value of filled option positions. It then derives the margin ratio, utilization and deficit
' flags. A failure while reading position values turns the affected totals into NaN, which
' suppresses the margin figures and the total-liquidity attribute. AccountProductKey gives value
' equality over an account number and product pair, for use as a dictionary key.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Math
Imports ElsymLogger
Imports BridgeTraderInterfaces
Imports FxBPrices

Partial Public Class CBTAccount
    Implements IBTAccount

#Region "liquidity structures"

    ''' <summary>
    ''' Represents the liquidity info of an account.
    ''' </summary>
    Partial Private Class CBTAccountBalanceInfo
        Implements IBTAccountBalanceInfo


        Private ReadOnly Property MarginAdjustment As Double Implements IBTAccountBalanceInfo.MarginAdjustment
            Get
                Return m_dblMarginAdjustment
            End Get
        End Property

        Private ReadOnly Property BalanceAdjustment As Double Implements IBTAccountBalanceInfo.BalanceAdjustment
            Get
                Return m_dblBalanceAdjustment
            End Get
        End Property

        ''' <summary>
        ''' The value comes from m_dblExtraAdjustment. It is added to EndBalance as the starting
        ''' liquidity of each AccountLiquidityInfo snapshot.
        ''' </summary>
        Private ReadOnly Property LiquidityAdjustment As Double Implements IBTAccountBalanceInfo.LiquidityAdjustment
            Get
                Return m_dblExtraAdjustment
            End Get
        End Property

        Private Function ExportXMLNode(ByVal xmlDoc As XmlDocument) As XmlNode Implements IBTAccountBalanceInfo.ExportXMLNode
            Dim dInitialMargin = Me.InitialMargin
            ' The cash balance is the initial margin less the margin adjustment. So initial margin
            ' 5000 and adjustment 1200 give 3800.
            Dim dCashBalance = dInitialMargin - MarginAdjustment

            ' The credit line takes the place of the credit-line argument in every margin
            ' calculation below, including the deficit test through the default property.
            Dim EndCash = CreditLine

            Dim dEndBalance = EndBalance

            ' Export it as an XML Node
            Dim liquidityInfo = GetCurrentLiquidityInfo()

            Dim BuyingPowerV1_Initial As Integer = 1
            Dim disableV2 As Boolean = False
            ' The default property of AccountLiquidityInfo is called with the credit line as
            ' creditLine. The flag is set only when that test reports a ratio below 1 and the
            ' initial margin exceeds the cash balance, which means MarginAdjustment is positive.
            If (DirectCast(liquidityInfo, AccountLiquidityInfo)(EndCash, dInitialMargin) AndAlso dInitialMargin > dCashBalance) Then disableV2 = True

            ' The deficit case takes precedence. The second case applies only with a non-negative
            ' credit line whose sum with the end balance is still negative, such as EndCash 0 and
            ' EndBalance -50.
            If disableV2 Then
                BuyingPowerV1_Initial = 16
            ElseIf EndCash >= 0 AndAlso (dEndBalance + EndCash) < 0 Then
                BuyingPowerV1_Initial = 15
            End If

            Dim balanceNode As XmlNode = modBridgeTraderHelper.XMLCreateNodeElement(xmlDoc, [Module].v(Of String)(2915215107UI))
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].u(Of String)(304483465UI), AccountNumber)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].x(Of String)(2239114097UI), dCashBalance)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].t(Of String)(192363942UI), dInitialMargin)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].t(Of String)(1384250972UI), EndCash)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].x(Of String)(1493343018UI), dEndBalance)

            ' A negative credit line adds nothing. With NetLiquidity 5000, EndCash -200 gives 5000
            ' and EndCash 1000 gives 6000. NaN from the snapshot carries through to the sum.
            Dim totalLiquidity = liquidityInfo.NetLiquidity + Max(EndCash, 0)

            Dim liquidityRatio As Double = 0
            If Not Double.IsNaN(totalLiquidity) Then
                modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].x(Of String)(4252823988UI), totalLiquidity)

                ' A zero initial margin leaves the ratio at 0 instead of dividing by zero. With
                ' 6000 total and 4000 margin, the ratio is 1.5 and is written as 150.
                If dInitialMargin <> 0 Then
                    liquidityRatio = totalLiquidity / dInitialMargin
                End If
            End If

            ' This attribute is written even when total liquidity is NaN, in which case the
            ' percentage is 0.
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].x(Of String)(414108173UI), String.Format([Module].w(Of String)(4023273918UI), liquidityRatio * 100))
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, balanceNode, [Module].u(Of String)(641254181UI), BuyingPowerV1_Initial)
            ' export the underlying balances
            If Me.m_ProductAdjustments.Count > 0 Then
                ' Each product adjustment becomes one child node holding the symbol's ID and the
                ' adjustment amount, appended under the balance node.
                For Each underlyingBalance In Me.m_ProductAdjustments
                    Dim underlyingNode As XmlNode = modBridgeTraderHelper.XMLCreateNodeElement(xmlDoc, [Module].w(Of String)(4152174173UI))
                    ' Each key is resolved through Symbols, and the ID of the
                    ' result is written in place of the raw key.
                    modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, underlyingNode, [Module].t(Of String)(2533955929UI), DirectCast(Me.m_Trader, CBridgeTrader).Symbols(underlyingBalance.Key).ID)
                    modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, underlyingNode, [Module].w(Of String)(2520918585UI), underlyingBalance.Value)
                    balanceNode.AppendChild(underlyingNode)
                Next
            End If

            Return balanceNode
        End Function

        ''' <summary>
        ''' Represents the liquidity info of a snapshot of an account.
        ''' </summary>
        Private Class AccountLiquidityInfo
            Implements IAccountLiquidityInfo

            ''' <summary>
            ''' This sentinel marks "no margin ratio" both in MarginPercent and in the deficit test.
            ''' Comparing against it keeps utilization at 0 when no ratio applies.
            ''' </summary>
            Private Const MaxMarginPercent As Double = 9999999999.0
            Private _dayCashPnl As Double
            Private _optionValue As Double
            Private _netLiquidity As Double
            Private _marginPercentApplicable As Boolean
            Private _marginPercent As Double
            Private _marginUtilizationPercent As Double
            Private _inMarginDeficit As Boolean
            Private _inMaintMarginDeficit As Boolean

            ''' <summary>
            ''' The snapshot is computed once here, and all properties only return the stored
            ''' fields. The cast needs the concrete balance class for its positions, trader,
            ''' decimals and maintenance percent.
            ''' </summary>
            Public Sub New(ByVal balance As IBTAccountBalanceInfo)
                Dim balanceInfo As CBTAccount.CBTAccountBalanceInfo = DirectCast(balance, CBTAccount.CBTAccountBalanceInfo)

                Dim dayCashTotal As Double = 0
                Dim optionTotal As Double = 0
                Dim liquidity = balance.EndBalance + balance.LiquidityAdjustment
                Dim dayCashOk As Boolean = True
                Dim optionOk As Boolean = True

                ' These defaults are what remains when NetLiquidity becomes NaN: the sentinel
                ' ratio, zero utilization and no deficit.
                _dayCashPnl = 0
                _optionValue = 0
                _netLiquidity = 0
                _marginPercentApplicable = False
                _marginPercent = MaxMarginPercent
                _marginUtilizationPercent = 0
                _inMarginDeficit = False
                _inMaintMarginDeficit = False

                ' Only filled positions count. Spot positions contribute DayCashPnL and option
                ' positions contribute Value, and any other kind is ignored.
                For Each position As IBTOpenPosition In From p In balanceInfo.m_Positions Where p.isFilled

                    If position.isSpot Then
                        ' After the first failure, no further spot positions are read. The partial
                        ' total stays in dayCashTotal but is never stored, because the field is
                        ' already NaN.
                        If dayCashOk Then
                            Try
                                Dim cashPnl = position.DayCashPnL
                                dayCashTotal += cashPnl
                                liquidity += cashPnl
                            Catch ex As Exception
                                DirectCast(balanceInfo.m_Trader, CBridgeTrader).Trace([Module].t(Of String)(1969759517UI), ex, LogLevel.Error)
                                dayCashOk = False
                                _dayCashPnl = Double.NaN
                                _netLiquidity = Double.NaN
                            End Try
                        End If

                    ElseIf position.isOption Then
                        If optionOk Then
                            Try
                                Dim positionValue = position.Value
                                optionTotal += positionValue
                                liquidity += positionValue
                            Catch ex As Exception
                                DirectCast(balanceInfo.m_Trader, CBridgeTrader).Trace([Module].v(Of String)(2481525604UI), ex, LogLevel.Error)
                                optionOk = False
                                _optionValue = Double.NaN
                                _netLiquidity = Double.NaN
                            End Try
                        End If
                    End If
                Next

                Dim decimals = balanceInfo.m_iDecimals

                ' These checks read the properties, so a NaN set in the loop is left as is.
                ' Otherwise the totals are rounded to the account's decimals.
                If Not Double.IsNaN(DayCashPNL) Then
                    _dayCashPnl = modBridgeTraderHelper.Round(dayCashTotal, decimals)

                End If
                If Not Double.IsNaN(OptionValue) Then
                    _optionValue = modBridgeTraderHelper.Round(optionTotal, decimals)

                End If
                ' Margin figures are computed only from a valid net liquidity, using the rounded
                ' value.
                If Not Double.IsNaN(NetLiquidity) Then

                    _netLiquidity = modBridgeTraderHelper.Round(liquidity, decimals)

                    Dim dInitialMargin = balance.InitialMargin
                    Dim dCreditLine = balance.CreditLine

                    If IsMarginApplicable(dCreditLine, dInitialMargin) Then
                        _marginPercentApplicable = True
                        _marginPercent = ComputeMarginPercent(dCreditLine, dInitialMargin)
                    End If

                    ' Utilization is the inverse of the ratio. A ratio of 2.0 gives 0.5, and a
                    ' ratio of exactly 0 leaves it at 0.
                    If MarginPercent < MaxMarginPercent Then
                        If MarginPercent <> 0 Then
                            _marginUtilizationPercent = 1 / MarginPercent
                        End If
                    Else
                        _marginUtilizationPercent = 0
                    End If

                    ' The thresholds are percentages while MarginPercent is a ratio. With ratio
                    ' 2.0, the initial test is 2.0 < 1 (false), and a maintenance value of 250
                    ' gives 2.0 < 2.5 (true).
                    If IsBelowThreshold(MarginPercent) Then _inMarginDeficit = True
                    If IsBelowThreshold(MarginPercent, balanceInfo.m_dblMarginPercentMaintenance) Then _inMaintMarginDeficit = True

                End If

            End Sub

            Private ReadOnly Property DayCashPNL As Double Implements IAccountLiquidityInfo.DayCashPNL
                Get
                    Return _dayCashPnl
                End Get
            End Property

            Private ReadOnly Property OptionValue As Double Implements IAccountLiquidityInfo.OptionValue
                Get
                    Return _optionValue
                End Get
            End Property

            Private ReadOnly Property NetLiquidity As Double Implements IAccountLiquidityInfo.NetLiquidity
                Get
                    Return _netLiquidity
                End Get
            End Property

            Private ReadOnly Property MarginPercentApplicable As Boolean Implements IAccountLiquidityInfo.MarginPercentApplicable
                Get
                    Return _marginPercentApplicable
                End Get
            End Property

            Private ReadOnly Property MarginPercent As Double Implements IAccountLiquidityInfo.MarginPercent
                Get
                    Return _marginPercent
                End Get
            End Property

            Private ReadOnly Property MarginUtilizationPercent As Double Implements IAccountLiquidityInfo.MarginUtilizationPercent
                Get
                    Return _marginUtilizationPercent
                End Get
            End Property

            Private ReadOnly Property InMarginDeficit As Boolean Implements IAccountLiquidityInfo.InMarginDeficit
                Get
                    Return _inMarginDeficit
                End Get
            End Property

            Private ReadOnly Property InMaintMarginDeficit As Boolean Implements IAccountLiquidityInfo.InMaintMarginDeficit
                Get
                    Return _inMaintMarginDeficit
                End Get
            End Property

            ''' <summary>
            ''' This repeats the margin calculation for a caller-supplied credit line and initial
            ''' margin without changing the snapshot. If the ratio does not apply, the sentinel
            ''' makes the result false, and NaN liquidity also returns false.
            ''' </summary>
            Default Public ReadOnly Property IsInMarginDeficit(ByVal creditLine As Double, ByVal initialMargin As Double) As Boolean
                Get
                    Dim inDeficit As Boolean
                    Dim marginRatio As Double
                    If Not Double.IsNaN(NetLiquidity) Then
                        marginRatio = MaxMarginPercent
                        If IsMarginApplicable(creditLine, initialMargin) Then
                            marginRatio = ComputeMarginPercent(creditLine, initialMargin)
                        End If
                        inDeficit = IsBelowThreshold(marginRatio, 100)
                    Else
                        inDeficit = False
                    End If
                    Return inDeficit
                End Get
            End Property

            ''' <summary>
            ''' The result is (NetLiquidity + creditLine) / initialMargin. For example, (8000 +
            ''' 2000) / 5000 gives 2.0. Callers check IsMarginApplicable first, so initialMargin is
            ''' positive here.
            ''' </summary>
            Private Function ComputeMarginPercent(ByVal creditLine As Double, ByVal initialMargin As Double) As Double
                Return (NetLiquidity + creditLine) / initialMargin
            End Function

            ''' <summary>
            ''' The ratio applies only with a non-negative credit line and a strictly positive
            ''' initial margin. A zero margin therefore never reaches the division.
            ''' </summary>
            Private Shared Function IsMarginApplicable(ByVal creditLine As Double, ByVal initialMargin As Double) As Boolean
                If creditLine >= 0 And initialMargin > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Function

            ''' <summary>
            ''' The threshold is given in percent and divided by 100 before comparing. The default
            ''' of 100 tests whether the ratio is below 1.
            ''' </summary>
            Private Shared Function IsBelowThreshold(ByVal value As Double, Optional ByVal threshold As Double = 100) As Boolean
                Return value < threshold / 100
            End Function
        End Class

    End Class

#End Region

#Region "reports/ exports"
    <System.Xml.Serialization.XmlRoot("queryresults")> Partial Public Class XmlPositions
        ''' <summary>
        ''' Rows starts as an empty list, so code adding rows or serializing a new instance never
        ''' sees Nothing.
        ''' </summary>
        Public Sub New()
            Rows = New List(Of CBTPosition)
        End Sub
    End Class
    <System.Xml.Serialization.XmlRoot("queryresults")> Partial Public Class XmlOpenPositions
        Public Sub New()
            Rows = New List(Of CBTOpenPosition)
        End Sub
    End Class

#End Region

#Region "Structures (used for caching)"

    Partial Private Class PositionsCache
        ''' <summary>
        ''' These collections index the same positions several ways: by order id, by group, by
        ''' account and by product. There are also per-product counts, split into spot and option,
        ''' plus account snapshots, balances and per-account-product margins.
        ''' </summary>
        Private mBridgeTrader As IBridgeTrader
        Private PositionsByOrder As New Dictionary(Of Long, IBTPosition)
        Private AllPositions As New List(Of IBTPosition)
        Private OrderPositions As New List(Of IBTPosition)
        Private OpenPositionsByGroup As New Dictionary(Of Long, IBTOpenPosition)
        Private OpenPositions As New List(Of IBTOpenPosition)
        Private PositionsByAccount As New Dictionary(Of String, List(Of IBTPosition))
        Private PositionsByProduct As New Dictionary(Of String, List(Of IBTPosition))
        Private ProductCount As New Dictionary(Of String, Integer)
        Private SpotProductCount As New Dictionary(Of String, Integer)
        Private OptionProductCount As New Dictionary(Of String, Integer)
        Private AccountInfos As New Dictionary(Of String, CBTAccount.AccountBalanceSnapshot)
        Private DemoAccounts As New HashSet(Of String)
        Private KnownAccounts As New HashSet(Of String)
        ''' <summary>
        ''' This dictionary is keyed by AccountProductKey, which relies on its value equality and
        ''' hash.
        ''' </summary>
        Private ProductMargins As New Dictionary(Of CBTAccount.AccountProductKey, Double)
        Private AccountBalances As New Dictionary(Of String, IBTAccountBalanceInfo)
        Private mCommonBaseCurrency As String
        ''' <summary>
        ''' This is a read-only public object that can serve as a common lock target for the
        ''' collections above.
        ''' </summary>
        Public ReadOnly SyncRoot As New Object
    End Class

#End Region

    ''' <summary>
    ''' Two instances are equal when both the account number and the product strings match, so
    ''' separately built keys find the same dictionary entry.
    ''' </summary>
    Private Class AccountProductKey : Implements IEquatable(Of AccountProductKey)

        Public ReadOnly AccountNumber As String
        Public ReadOnly Product As String

        Public Sub New(ByVal firstKey As String, ByVal secondKey As String)
            AccountNumber = firstKey
            Product = secondKey
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' A non-key object becomes Nothing through TryCast and so compares unequal.
            Return IEquatable_Equals(TryCast(obj, AccountProductKey))
        End Function
        ' Equals Method
        Private Function IEquatable_Equals(ByVal other As AccountProductKey) As Boolean Implements IEquatable(Of AccountProductKey).Equals
            If other Is Nothing Then Return False
            If ReferenceEquals(Me, other) Then Return True
            Return AccountNumber = other.AccountNumber AndAlso Product = other.Product
        End Function
        ' GetHashCode override
        Public Overrides Function GetHashCode() As Integer

            ' Hashing is done in a Long so the two multiply-and-add steps cannot overflow. The
            ' first step gives 17 × 23 = 391 plus the account hash, and the second multiplies that
            ' by 23 and adds the product hash.
            Dim hash As Long = 17

            ' If AccountNumber or Product is Nothing, the resulting exception is caught, and the
            ' hash accumulated so far is used.
            Try
                hash = hash * 23 + AccountNumber.GetHashCode()
                hash = hash * 23 + Product.GetHashCode()
            Catch ex As Exception
            End Try
            ' The Long result is reduced to an Integer through the shared helper rather than by a
            ' direct conversion that could overflow.
            Return FxBPrices.modSharedFunctions.LongToIntegerNoOverflow(hash)
        End Function
    End Class
End Class
