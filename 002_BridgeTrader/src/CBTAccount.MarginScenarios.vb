' Collects per-order margin scenario rows for one account and product under either a SPAN or an
' NFA calculation style, then renders them as a DataTable. A caller builds the collection with a
' style, obtains rows through the factory method matching that style, fills the row's public
' fields and passes it to AddScenarioRow. In SPAN mode, AddScenarioRow sums profit/loss and
' long-option impact per scenario index into two dictionaries, so a row's values must be final
' before it is added. ToDataTable filters the rows, reads those per-scenario totals, and adds
' style-specific columns.
Imports BridgeTraderInterfaces

Partial Public Class CBTAccount
  Implements IBTAccount

  ''' <summary>
  ''' The numeric values are explicit, so code that stores or compares the integer form depends on
  ''' SPAN being 0 and NFA 1.
  ''' </summary>
  Protected Enum MarginCalcStyle As Integer
    SPAN = 0
    NFA = 1
  End Enum

  ''' <summary>
  ''' Owns the added rows and the per-scenario sums built from them; only AddScenarioRow writes the
  ''' sums.
  ''' </summary>
  Protected Class MarginScenarioDataRowCollection

    Public ReadOnly SessionID As String
    Public ReadOnly AccountNumber As Integer
    Public ReadOnly CurrencyNumber As Integer
    Public ReadOnly Product As String
    Private m_MarginStyle As MarginCalcStyle
    Private ReadOnly scenarioVolas As New Dictionary(Of Integer, Double)
    Private ReadOnly scenarioRangeValues As New Dictionary(Of Integer, Double)

    Public ReadOnly MarginIndex As Integer

    Private ReadOnly scenarios As New List(Of MarginScenarioDataRow)
    Public ReadOnly RunDate As DateTime
    Public ReadOnly CalcDate As DateTime

    ''' <summary>
    ''' Only the symbol's ID and long name are read, so the collection does not reassign the ByRef
    ''' argument. An omitted calculation date falls back to the parameter default. The Select sets
    ''' MarginIndex to 3 for SPAN and 0 for NFA; any other cast enum value leaves it at 0.
    ''' </summary>
    Public Sub New(s As String, accountNo As Integer, ByRef bondCurrency As FxBPricesInterfaces.ISymbol, _
                   style As MarginCalcStyle, Optional calculationDate As DateTime = #9/9/9999#)
      SessionID = s
      AccountNumber = accountNo
      CurrencyNumber = bondCurrency.ID
      Product = bondCurrency.SymbolLongName
      m_MarginStyle = style
      Me.RunDate = DateTime.UtcNow
      Me.CalcDate = calculationDate
      Select Case style
        Case MarginCalcStyle.SPAN
          MarginIndex = 3
        Case MarginCalcStyle.NFA
          MarginIndex = 0
      End Select
    End Sub

    Public ReadOnly Property MarginStyle As CBTAccount.MarginCalcStyle
      Get
        Return m_MarginStyle
      End Get
    End Property

    ''' <summary>
    ''' Guards against mixing styles: calling this on a SPAN collection throws
    ''' InvalidOperationException. The row gets scenario index 0 and no position, so its OrderNumber
    ''' is 0.
    ''' </summary>
    Public Function NewNFARow() As MarginScenarioDataRow

      If Not Me.MarginStyle = CBTAccount.MarginCalcStyle.NFA Then
        Throw New InvalidOperationException("NFA row could only be used in NFA margin scenarios.")
      End If
      Return MarginScenarioDataRow.Create()

    End Function

    ''' <summary>
    ''' Throws InvalidOperationException unless the collection is SPAN. A non-null pos must be a
    ''' CBTPosition, or the row constructor's cast fails.
    ''' </summary>
    Public Function NewSPANRow(scenarioIndex As Integer, pos As IBTPosition) As MarginScenarioDataRow

      If Not Me.MarginStyle = CBTAccount.MarginCalcStyle.SPAN Then
        Throw New InvalidOperationException("SPAN row could only be used in SPAN Margin model.")
      End If
      Return MarginScenarioDataRow.Create(scenarioIndex, pos)

    End Function

    ''' <summary>
    ''' Every row is stored, but only SPAN rows feed the per-index sums. For example, two rows for
    ''' index 5 with OrderProfitLoss 100 and -30 leave scenarioVolas(5) at 70.
    ''' </summary>
    Public Sub AddScenarioRow(scenarioRow As MarginScenarioDataRow)

      scenarios.Add(scenarioRow)
      If Me.MarginStyle = MarginCalcStyle.SPAN Then
        If Not scenarioRangeValues.ContainsKey(scenarioRow.ScenarioIndex) Then
          scenarioRangeValues(scenarioRow.ScenarioIndex) = scenarioRow.OrderLongOptionImpact
        Else
          scenarioRangeValues(scenarioRow.ScenarioIndex) += scenarioRow.OrderLongOptionImpact
        End If

        Dim scenarioVola As Double
        If Not scenarioVolas.TryGetValue(scenarioRow.ScenarioIndex, scenarioVola) Then
          scenarioVola = scenarioRow.OrderProfitLoss
        Else
          scenarioVola += scenarioRow.OrderProfitLoss
        End If
        scenarioVolas(scenarioRow.ScenarioIndex) = scenarioVola
      End If

    End Sub

    ''' <summary>
    ''' Builds a new table on each call. With no stored rows it returns the columns and no rows. The
    ''' per-scenario lookups are cached in local dictionaries, so each index is looked up once per
    ''' call.
    ''' </summary>
    Public Function ToDataTable() As DataTable

      Dim result As New DataTable("BTMarginScenarios")
      With result
        .Columns.Add("MarginIndex", GetType(Integer))
        .Columns.Add("MarginPercentage", GetType(Double))
        .Columns.Add("UseFixedMargin", GetType(Boolean))
        .Columns.Add("ScenarioIndex", GetType(Integer))
        .Columns.Add("DomesticInterest", GetType(Double))
        .Columns.Add("ForeignInterest", GetType(Double))
        .Columns.Add("RateScalingFactor", GetType(Double))
        .Columns.Add("BCEPercentage", GetType(Integer))
        .Columns.Add("IsMaxScenario", GetType(Boolean))
        .Columns.Add("RangeValue", GetType(Double))
        .Columns.Add("BaseVola", GetType(Double))
        .Columns.Add("ProfitLoss", GetType(Double))
        .Columns.Add("ScenarioVola", GetType(Double))
        .Columns.Add("UnderlyingBasis", GetType(Double))
        .Columns.Add("LongOptionImpact", GetType(Double))
        .Columns.Add("LongOptionRangeValue", GetType(Double))
        .Columns.Add("OpenSpotQty", GetType(Double))
        .Columns.Add("$Order.Number", GetType(Integer))
        .Columns.Add("OpenSpotLots", GetType(Double))
        .Columns.Add("ExchangeRate", GetType(Double))
        .Columns.Add("ShortOptionPremium", GetType(Double))
        .Columns.Add("Exception", GetType(String))

        Dim shortOptionMargins As New Dictionary(Of Integer, Double)
        Dim longOptionRangeValues As New Dictionary(Of Integer, Double)

        If Me.scenarios.Count > 0 Then
          ' Rows are kept or dropped by IsListedScenario through the scenarioFilter delegate.
          For Each scenarioRow In Me.scenarios.Where(Me.scenarioFilter)
            Dim newRow = result.NewRow
            ' The Exception column is always filled: it holds the row's error message or, when
            ' there is none, a note naming the margin style.
            If scenarioRow.Exception IsNot Nothing Then
              newRow("Exception") = scenarioRow.Exception.Message
            Else
              newRow("Exception") = String.Format("Scenarios are calculated as per {0} margin model.", MarginStyle.ToString)
            End If
            ' A row that carries an exception gets only the Exception column; every other column
            ' stays DBNull.
            If scenarioRow.Exception Is Nothing Then
              newRow("MarginIndex") = MarginIndex
              newRow("MarginPercentage") = scenarioRow.MarginPercent
              ' The collection-wide MarginValue is repeated on every row; it must be set before
              ' this call to appear.
              newRow("BCEPercentage") = MarginValue
              newRow("$Order.Number") = scenarioRow.OrderNumber
              newRow("ScenarioIndex") = scenarioRow.ScenarioIndex
              newRow("RangeValue") = scenarioRow.RangeValue
              newRow("ScenarioVola") = scenarioRow.ScenarioVolatility
              newRow("ProfitLoss") = scenarioRow.OrderProfitLoss
              Dim shortOptionMargin As Double
              If Not shortOptionMargins.TryGetValue(scenarioRow.ScenarioIndex, shortOptionMargin) Then
                shortOptionMargin = Me.GetScenarioShortOptionMargin(scenarioRow.ScenarioIndex)
                shortOptionMargins(scenarioRow.ScenarioIndex) = shortOptionMargin
              End If
              ' The LongOptionImpact column receives the per-scenario sum of OrderProfitLoss
              ' gathered by AddScenarioRow, not the row's own OrderLongOptionImpact.
              newRow("LongOptionImpact") = shortOptionMargin
              newRow("UnderlyingBasis") = scenarioRow.UnderlyingBasis
              newRow("UseFixedMargin") = scenarioRow.UseFixedMargin
              Select Case MarginStyle
                Case MarginCalcStyle.SPAN
                  newRow("DomesticInterest") = scenarioRow.DomesticInterest
                  newRow("ForeignInterest") = scenarioRow.ForeignInterest
                  newRow("BaseVola") = scenarioRow.BaseVolatility
                  ' Marks the row whose index equals LowestScenarioIndex, which is 0 unless the
                  ' caller changes it.
                  newRow("IsMaxScenario") = scenarioRow.ScenarioIndex = Me.LowestScenarioIndex
                  newRow("RangeValue") = scenarioRow.RangeValue
                  newRow("ScenarioVola") = scenarioRow.ScenarioVolatility
                  newRow("RateScalingFactor") = scenarioRow.RangeMultiplier
                  Dim longOptionRangeValue As Double
                  If Not longOptionRangeValues.TryGetValue(scenarioRow.ScenarioIndex, longOptionRangeValue) Then
                    ' This is the per-scenario sum of OrderLongOptionImpact. Rows with the same
                    ' index show the same total.
                    longOptionRangeValue = Me.GetScenarioOptionLongRangeValue(scenarioRow.ScenarioIndex)
                    longOptionRangeValues(scenarioRow.ScenarioIndex) = longOptionRangeValue
                  End If
                  newRow("LongOptionRangeValue") = longOptionRangeValue
                Case MarginCalcStyle.NFA
                  newRow("OpenSpotQty") = scenarioRow.SpotAndShortOptionQty
                  ' Zero or negative lot counts leave OpenSpotLots as DBNull rather than writing
                  ' the number.
                  If scenarioRow.SpotAndShortOptionLots > 0 Then
                    newRow("OpenSpotLots") = scenarioRow.SpotAndShortOptionLots
                  End If
                  newRow("ExchangeRate") = scenarioRow.ExchangeRate
                  newRow("ShortOptionPremium") = scenarioRow.ShortOptionPremium
              End Select
            End If
            result.Rows.Add(newRow)
          Next
        End If
      End With
      Return result

    End Function

    ''' <summary>
    ''' Returns 0 for an index that has no SPAN rows, including every index in an NFA collection.
    ''' </summary>
    Friend Function GetScenarioShortOptionMargin(scenarioIndex As Integer) As Double

      Dim scenarioVola As Double
      If Not scenarioVolas.TryGetValue(scenarioIndex, scenarioVola) Then
        Return 0
      Else
        Return scenarioVola
      End If

    End Function

    ''' <summary>
    ''' Set by the caller and copied into BCEPercentage on every listed row.
    ''' </summary>
    Public MarginValue As Double

    Public LowestScenarioIndex As Integer = 0

    ''' <summary>
    ''' Bound at construction to IsListedScenario, so ToDataTable always filters with the instance's
    ''' current style.
    ''' </summary>
    Private scenarioFilter As Func(Of MarginScenarioDataRow, Boolean) = AddressOf IsListedScenario

    ''' <summary>
    ''' Returns 0 when no SPAN row with this index was added.
    ''' </summary>
    Private Function GetScenarioOptionLongRangeValue(scenarioIndex As Integer) As Double

      Dim scenarioRangeValue As Double
      If Not scenarioRangeValues.TryGetValue(scenarioIndex, scenarioRangeValue) Then
        Return 0
      Else
        Return scenarioRangeValue
      End If

    End Function

    ''' <summary>
    ''' Rows with an exception are always kept so errors reach the table. NFA keeps all rows. SPAN
    ''' keeps only rows whose OrderNumber is above 0, so rows without an order or position are
    ''' dropped.
    ''' </summary>
    Private Function IsListedScenario(s As MarginScenarioDataRow) As Boolean
      If s.Exception IsNot Nothing Then
        Return True
      ElseIf Me.MarginStyle = MarginCalcStyle.NFA Then
        Return True
      ElseIf Me.MarginStyle = MarginCalcStyle.SPAN AndAlso s.OrderNumber > 0 Then
        Return True
      Else
        Return False
      End If
    End Function
  End Class

  ''' <summary>
  ''' Holds one order's values for one scenario. Apart from the index, position and order, all
  ''' fields are public and set by the caller after creation.
  ''' </summary>
  Protected Class MarginScenarioDataRow

    Private ReadOnly position As IBTPosition
    Private ReadOnly order As IOrder
    Public ReadOnly ScenarioIndex As Integer
    Public MarginPercent As Double
    Public UseFixedMargin As Boolean
    Public DomesticInterest As Double
    Public ForeignInterest As Double
    Public BaseVolatility As Double
    Public RangeValue As Double
    Public ScenarioVolatility As Double
    Public OrderProfitLoss As Double
    Public UnderlyingBasis As Double
    ''' <summary>
    ''' Summed per scenario index by AddScenarioRow in SPAN mode.
    ''' </summary>
    Public OrderLongOptionImpact As Double = 0

    Public RangeMultiplier As Double
    Public SpotAndShortOptionQty As Double
    Public SpotAndShortOptionLots As Double
    Public ExchangeRate As Double
    Public ShortOptionPremium As Double
    Public Exception As System.Exception

    Friend Shared Function Create() As MarginScenarioDataRow
      Return New MarginScenarioDataRow(0, Nothing)
    End Function
    Friend Shared Function Create(index As Integer, pos As IBTPosition) As MarginScenarioDataRow
      Return New MarginScenarioDataRow(index, pos)
    End Function
    ''' <summary>
    ''' The position is cast to CBTPosition to reach its reference order. A null position gives a
    ''' null order through the null-conditional operator.
    ''' </summary>
    Private Sub New(s As Integer, pos As IBTPosition)
      Me.ScenarioIndex = s
      Me.position = pos
      Me.order = CType(pos, CBTPosition)?.ReferenceOrder
    End Sub
    ''' <summary>
    ''' A closing order reports the transaction number of the trade it closes. Other orders report
    ''' their execution's transaction number, or 0 when there is no execution result. Without an
    ''' order, the position's number is used, and 0 when there is no position. A value outside
    ''' Integer range makes CInt throw OverflowException.
    ''' </summary>
    Public ReadOnly Property OrderNumber As Integer
      Get
        If Me.order IsNot Nothing Then
          If TypeOf Me.order Is IOrderClose Then
            Return CInt(CType(Me.order, IOrderClose).OpenTransactionNumber)
          Else
            Return CInt(If(Me.order.ExecutionResult?.TransactionNumber, "0"))
          End If
        Else
          Return CInt(If(Me.position?.OrderNumber, 0L))
        End If
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Quantities are whole-number Long counts, while totals, prices, premium and exchange rate are
  ''' Double.
  ''' </summary>
  Public Structure PositionsSummary
    Public OpenSpotQty As Long
    Public OpenSpotQtyTotal As Double
    Public SpotAverageFill As Double
    Public OptionShortQty As Long
    Public OptionShortQtyTotal As Double
    Public OptionShortPremiumPaid As Double
    Public LastFillOrUnderlying As Double
    Public LastExchangeRate As Double
    Public NonOptionQty As Long
  End Structure

  ''' <summary>
  ''' Pairs a value with the time it was recorded.
  ''' </summary>
  Private Structure TimedValue
    Public Value As Double
    Public Timestamp As DateTime
  End Structure

  ''' <summary>
  ''' Gathers one option leg's quote, pricing inputs, quantity, open position and strategy in a
  ''' single value type.
  ''' </summary>
  Private Structure OptionLegInfo
    Public Quote As FxBPricesInterfaces.IOptionQuote
    Public Price As Double
    Public Strike As Double
    Public UnderlyingPrice As Double
    Public Volatility As Double
    Public Premium As Double
    Public Quantity As Long
    Public OpenPosition As IBTOpenPosition
    Public Strategy As OptionStrategies
  End Structure

  ''' <summary>
  ''' Explicit values, so stored integer forms map to Account as 0 and Product as 1.
  ''' </summary>
  Private Enum SummaryScope As Integer
    Account = 0
    Product = 1
  End Enum

End Class
