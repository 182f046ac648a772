' Computes the risk and valuation figures an open position exposes through IBTOpenPosition: signed
' greeks, the exchange rate used to convert results, the mark price and its change from the fill,
' and rounded value and profit and loss. The mark price Offset feeds Change, Value and PnL, and
' the hypothetical members let a caller pass another offset or option quote so the same arithmetic
' prices what-if scenarios. Greeks and volatility come from the lazily loaded OptionQuote, and
' prices come from PriceData in the other part of the class. Each call to OffsetExchangeRate asks
' the connector again, because nothing here caches the rate.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml.Serialization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Partial Public Class CBTOpenPosition

#Region "Implementation of IBTOpenPosition"

    Private Function GreekData(ByVal greekType As GreekValueTypes) As Double Implements IBTOpenPosition.GreekData

        ' Uses the position's own option quote, while HypotheticalGreekData accepts any quote so a
        ' caller can evaluate a different market state.
        Return Me.HypotheticalGreekData(greekType, Me.OptionQuote)

    End Function

    Private Function HypotheticalGreekData(ByVal greekType As GreekValueTypes, ByVal OptionQuote As IOptionQuote) As Double Implements IBTOpenPosition.HypotheticalGreekData

        Dim dblValue As Double, Multiplier As Integer = 1, p As PriceValueTypes, g As GreekValueTypes

        ' Spot and forward positions carry one unit of delta and no other greek, and a sale flips
        ' the sign.
        If Me.isSpot OrElse Me.isForward Then

            'linear positions: delta only
            If greekType = GreekValueTypes.Delta Then
                dblValue = 1
            Else
                dblValue = 0
            End If

            If Me.isSell Then
                Multiplier = -1
            End If

        Else

            ' Greeks are read on the side the position was dealt: the ask for a bought option and
            ' the bid for a sold one.
            p = PriceValueTypes.Bid
            If Me.isBuy Then
                p = PriceValueTypes.Ask
            End If

            ' The absolute value discards whatever sign the quote uses, so the sign comes only
            ' from the Multiplier table below.
            dblValue = System.Math.Abs(OptionQuote.GreekDataRaw(greekType, p))

            'sign is always seen from the trader side
            g = greekType
            ' For example, a sold call gets negative delta, gamma, rho and vega with positive
            ' theta and phi, and a bought put gets negative delta, theta and rho. Any greek type
            ' not listed keeps a Multiplier of 1.
            Select Case g
                Case GreekValueTypes.Delta
                    If (Me.isSell And Me.isCall) Or (Me.isBuy And Me.isPut) Then
                        Multiplier = -1
                    End If
                Case GreekValueTypes.Gamma
                    If Me.isSell Then
                        Multiplier = -1
                    End If
                Case GreekValueTypes.Theta
                    If Me.isBuy Then
                        Multiplier = -1
                    End If
                Case GreekValueTypes.Phi
                    If (Me.isBuy And Me.isCall) Or (Me.isSell And Me.isPut) Then
                        Multiplier = -1
                    End If
                Case GreekValueTypes.Rho
                    If (Me.isSell And Me.isCall) Or (Me.isBuy And Me.isPut) Then
                        Multiplier = -1
                    End If
                Case GreekValueTypes.Vega
                    If Me.isSell Then
                        Multiplier = -1
                    End If
            End Select

        End If

        'multiply by quantity and contract size
        dblValue = Multiplier * dblValue * Me.Quantity * Me.ContractSize

        Return dblValue

    End Function

    Private Function OffsetExchangeRate() As Double Implements IBTOpenPosition.OffsetExchangeRate

        Return Me.OffsetExchangeRate(Me.BaseCurrency)

    End Function

    ''' <summary>
    ''' Returns the mid of the connector's exchange rate for the product against strBaseCurrency, at
    ''' the given value date or, when none is passed, at the server's current time.
    ''' </summary>
    Friend Function OffsetExchangeRate(ByVal strBaseCurrency As String, Optional ByVal PositionDateTime As DateTime? = Nothing) As Double

        Dim dtValueDate As Date

        Try

            If Me.BTL.UseExchangeRate Then

                dtValueDate = PositionDateTime.GetValueOrDefault(Me.BTL.ServerDateTime)

                OffsetExchangeRate = CType(Me.BTL, CBridgeTrader).BTConnector.GetExchangeRate(Me.Product, strBaseCurrency, dtValueDate).PriceData(PriceValueTypes.Mid)

            Else

                'e.g. PTAX, FIX are provided in BaseCurrency terms
                OffsetExchangeRate = 1

            End If

        Catch ex As Exception

            ' Failures are rethrown with the product and the currency, plus either the requested
            ' value date or the word "current", and the original exception is kept as the inner
            ' exception.
            Dim strOperationDescription As String = String.Format("product {0}, base currency {1}", Me.Product, strBaseCurrency)
            Dim strAssetClass As String = ""

            If PositionDateTime.HasValue Then
                strOperationDescription &= String.Format(", value date {0}", dtValueDate)
            Else
                strAssetClass = " current"
            End If

            Throw New Exception(String.Format("Unable to get the{0} exchange rate: {1}", strAssetClass, strOperationDescription), ex)

        End Try

    End Function

    Public ReadOnly Property Ask As Double Implements IBTOpenPosition.Ask
        Get
            Ask = PriceData(PriceValueTypes.Ask)
        End Get
    End Property

    Public ReadOnly Property Bid As Double Implements IBTOpenPosition.Bid
        Get
            Bid = PriceData(PriceValueTypes.Bid)
        End Get
    End Property

    Public Overloads ReadOnly Property Change As Double Implements IBTOpenPosition.Change
        Get
            Return Me.Change(Offset:=Me.Offset)
        End Get
    End Property

    Friend Overloads ReadOnly Property Change(ByVal Offset As Double) As Double
        Get
            Dim dblFilled As Double = Me.Filled

            'closing position: compare with the position being closed
            If Me.isClose Then
                dblFilled = CType(Me.PositionBeingClosed, IBTPosition).Filled
            End If

            Return Me.PriceChange(dblFilled, Offset)

        End Get
    End Property

    Public ReadOnly Property Offset As Double Implements IBTOpenPosition.Offset
        Get

            ' Mark price: a bought position is marked at the bid and a sold one at the ask, which
            ' is the side opposite to the one greeks are read from.
            If Me.isBuy Then
                Return Me.Bid
            Else
                Return Me.Ask
            End If

        End Get
    End Property

    <XmlIgnore()> _
    Protected Overrides ReadOnly Property PnL As Double
        Get
            Return Me.HypotheticalPnL(Me.Offset)
        End Get
    End Property

    Private Function HypotheticalPnL(ByVal OffsetValue As Double) As Double Implements IBTOpenPosition.HypotheticalPnL
        ' Profit and loss adds trading costs from CostRaw to the performance and then rounds to
        ' the cash rounding length, whereas Value uses the same performance without costs.
        Return modBridgeTraderHelper.Round(Me.PerformanceOffset(OffsetValue) + Me.CostRaw, Me.CashRoundingLength)
    End Function

    Public ReadOnly Property DayCashPnL As Double Implements IBTOpenPosition.DayCashPnL
        Get
            ' Day cash figure takes out whatever rollover contribution callers have stored through
            ' the property below.
            Return Me.Value - Me.RolloverContribution
        End Get
    End Property

    Public Property RolloverContribution As Double Implements IBTOpenPosition.RolloverContribution
        Get
            Return Me.m_dblRolloverContribution
        End Get
        Set(ByVal Value As Double)
            Me.m_dblRolloverContribution = Value
        End Set
    End Property

    <XmlIgnore()> _
    Private ReadOnly Property Value As Double Implements IBTOpenPosition.Value
        Get
            Return Me.Value(Offset:=Me.Offset)
        End Get
    End Property

    Private ReadOnly Property Value(ByVal Offset As Double) As Double
        Get
            Return modBridgeTraderHelper.Round(Me.PerformanceOffset(Offset), Me.CashRoundingLength)
        End Get
    End Property

    Private ReadOnly Property PerformanceOffset(ByVal Offset As Double) As Double
        Get
            Dim dblValue As Double = 0.0#

            ' Spots go through the three-argument Change overload and every other instrument
            ' through the negated CashPnL. Both use OffsetExchangeRate with no date, which means
            ' the rate at the server's current time.
            If Me.isSpot Then
                'notional times spot rate change
                dblValue = Me.Change(Me.Change(Offset), Me.OffsetExchangeRate(), Me.Quantity)
            Else
                'spot change times quantity
                'qty is signed
                dblValue = -1 * Me.CashPnL(Offset, Me.OffsetExchangeRate(), Me.Quantity)
            End If

            Return dblValue
        End Get
    End Property

    Public Function HypotheticalValue(ByVal OffsetValue As Double) As Double Implements IBTOpenPosition.HypotheticalValue
        ' What-if value at an arbitrary offset price, with the same rounding and no costs.
        Return Me.Value(Offset:=OffsetValue)
    End Function

    Public Function DaysToExpire() As Double Implements IBTOpenPosition.DaysToExpire
        'remaining time to final maturity, if option

        If Me.isOption Then
            ' Non-options, and options without a quote, report 0 days.
            Return If(Me.OptionQuote Is Nothing, 0.0#, Me.OptionQuote.DaysToExpire)
        Else
            Return 0
        End If

    End Function

    Public Function OffsetVolatility() As Double Implements IBTOpenPosition.OffsetVolatility
        'implied volatility at quote offset

        If Me.isOption Then
            ' Non-options fall through to the function's default return value, 0.
            Return If(Me.OptionQuote Is Nothing, 0.0#, Me.OptionQuote.OptionCalcData(OptionCalcValueTypes.ImpliedVolatility))
        End If

    End Function

#End Region

End Class
