' Part of an option quote that ties an ICompanyPrices store, an optional valuation date and an
' option context to lookups of pricing settings and cached per-price-type option data. The
' constructors fix the store, date and context, and later members read through them. Several
' members read tenor or month-indexed settings from the store and fall back to 0 or an empty list
' when the store is Nothing. The other members read a GetCachedOptionData entry for a price type
' and return its underlying, volatility, interest-rate or settings-date values. SetOverrideFeeds
' replaces the price cache dictionary, so prices cached before a feed change are not reused.
Option Strict On
Option Explicit On
Option Infer Off

Imports FxBPricesInterfaces
Imports MidebexLogger


Namespace FxBPrices

Partial Public Class COptionQuote
  Implements IDisposable
  Implements IOptionQuote

  Private DiscountRate As Double? = Nothing
  Private CachedRate As Double? = Nothing
  Private _companyPrices As ICompanyPrices
  Private CompanyPricesStore As CCompanyPrices
  Private ValuationDate As DateTime? = Nothing
  ''' <summary>
  ''' Replaced wholesale by SetOverrideFeeds; nothing here clears it piecemeal.
  ''' </summary>
  Private CacheToken As New FxBPricesExport.PriceCacheDictionary
  ''' <summary>
  ''' Nothing means no feed override is active; otherwise it holds integer feed identifiers.
  ''' </summary>
  Private FeedOverrides As ArrayList
  Private PendingOverrideA As Object
  Private PendingOverrideB As Object
  Private VolatilityShift As Double?
  Private RateShift As Double?
  Private DividendYield As Double?
  Private MaxTradeableAgeOverride As Object
  Private SettingsDateOverride As DateTime?
  Private AggregateFeed As AggregateFeedType?
  Private IsLiveFlag As Boolean?
  Private IsDirty As Boolean = False
  Private BaseVolatility As Double = 0
  ''' <summary>
  ''' Default of 250 is exposed through IOptionQuote.CacheTimeout_ms, which only stores and returns
  ''' it.
  ''' </summary>
  Private CacheTimeoutSetting As Integer = 250
  Private OptionContext As OptionContext2
  Private RefreshInterval As TimeSpan? = Nothing
  Private SettingsByKey As Specialized.HybridDictionary
  Private ContractStyle As OptionContractStyle? = Nothing
  Private mModel0SettingsGUID As String = Nothing
  Private DepthFilter As String = Nothing
  Public RoundDecimals As Integer = 6
  Public RoundLevelsDecimals As Integer = 6
  Public NoDataBehavior As NoDataHandlingMode = NoDataHandlingMode.NullResults_Default
  Public UseSharedPriceDepthCache As Boolean = False
  Private IsSharedDepthInUse As Boolean = False

  Public Sub New(ByRef prices As ICompanyPrices, ByVal valueDate As DateTime?)
    Me.New(prices, valueDate, Nothing)
  End Sub

  ''' <summary>
  ''' The CType throws InvalidCastException if prices is an ICompanyPrices of another class, but a
  ''' Nothing prices leaves the store Nothing, which the guarded lookups below tolerate. A missing
  ''' context gets a fresh OptionContext2 so later indexing never sees Nothing.
  ''' </summary>
  Friend Sub New(ByRef prices As ICompanyPrices, ByVal valueDate As DateTime?, ByVal context As OptionContext2)
    _companyPrices = prices
    CompanyPricesStore = CType(_companyPrices, CCompanyPrices)
    ValuationDate = valueDate
    If context Is Nothing Then
      Me.OptionContext = New OptionContext2
    Else
      Me.OptionContext = context
    End If
  End Sub

#Region "Logging"
  Private Sub Trace(ByVal message As String)
  End Sub
#End Region

  Friend ReadOnly Property CompanyPricesRef() As CCompanyPrices
    Get
      Return CompanyPricesStore
    End Get
  End Property

  ''' <summary>
  ''' Indexes the store by the option context and the effective date from
  ''' GetEffectiveDateOfOption(False). It returns Nothing when there is no store or no entry, and
  ''' the Finally makes the exit trace run on every path.
  ''' </summary>
  Private ReadOnly Property lookupModel0Cache() As IPricesSettings
    Get
      Dim entry As CCompanyPrices.PriceSettingsEntry
      Trace("")
      Try
        If CompanyPricesStore IsNot Nothing Then
          entry = CompanyPricesStore(OptionContext, GetEffectiveDateOfOption(False))
          If entry IsNot Nothing Then
            Return entry.Settings
          End If
        End If
      Finally
        Trace("")
      End Try
      Return Nothing
    End Get
  End Property

  Private Property CacheTimeout_ms() As Integer Implements IOptionQuote.CacheTimeout_ms
    Get
      Return CacheTimeoutSetting
    End Get
    Set(ByVal Value As Integer)
      CacheTimeoutSetting = Value
    End Set
  End Property

  ''' <summary>
  ''' Default property; without cached data for PriceType, returning Nothing yields Date.MinValue
  ''' rather than a null.
  ''' </summary>
  Default Public ReadOnly Property EntryDateUsed(ByVal PriceType As PriceValueTypes) As Date
    Get
      Dim data As accountOptionDataCache = GetCachedOptionData(PriceType)
      If data Is Nothing Then
        Return Nothing
      End If
      Return data.settingsDate
    End Get
  End Property

  ''' <summary>
  ''' Returns an empty list rather than Nothing when there is no store, so callers can enumerate the
  ''' result directly.
  ''' </summary>
  Private ReadOnly Property ShowModelIfDealMode0() As ArrayList
    Get
      Dim result As New ArrayList
      If CompanyPricesStore IsNot Nothing Then
        result = CompanyPricesStore.GetSettingList("", "", "")
      End If
      Return result
    End Get
  End Property

  ''' <summary>
  ''' The cache is replaced before the blank check, so even an empty or whitespace-only argument
  ''' discards cached prices as well as clearing the overrides.
  ''' </summary>
  Public Sub SetOverrideFeeds(ByVal FeedsCSV As String)
    CacheToken = New FxBPricesExport.PriceCacheDictionary
    If Len(Trim(FeedsCSV)) = 0 Then
      UnsetOverrideFeeds()
      Exit Sub
    End If
    FeedOverrides = New ArrayList
    ' Each piece goes through CInt, so a non-numeric piece throws and leaves FeedOverrides partly
    ' filled.
    For Each feed As String In Split(FeedsCSV, "")
      FeedOverrides.Add(CInt(feed))
    Next
  End Sub

  Public Sub UnsetOverrideFeeds()
    FeedOverrides = Nothing
  End Sub

  ''' <summary>
  ''' Stores any object, but reads back a boxed Double only when the value is numeric, and Nothing
  ''' otherwise. For example, "500" reads back as 500.0 and "abc" reads back as Nothing.
  ''' </summary>
  Public Property OverrideMaxTradeableSettingsAgeMilliseconds() As Object
    Get
      If MaxTradeableAgeOverride Is Nothing Then
        Return Nothing
      ElseIf Not IsNumeric(MaxTradeableAgeOverride) Then
        Return Nothing
      Else
        Return CDbl(MaxTradeableAgeOverride)
      End If
    End Get
    Set(ByVal Value As Object)
      MaxTradeableAgeOverride = Value
    End Set
  End Property

  ''' <summary>
  ''' A numeric override wins; otherwise the store setting is used with Double.MaxValue as its
  ''' default.
  ''' </summary>
  Private ReadOnly Property MaxTradeableSettingsAgeMilliseconds() As Double
    Get
      Dim result As Double
      Dim overrideValue As Object = OverrideMaxTradeableSettingsAgeMilliseconds
      If overrideValue IsNot Nothing Then
        result = CDbl(overrideValue)
      Else
        result = CompanyPricesStore.GetSettingValue("", "", Double.MaxValue, #9/9/9999#)
      End If
      Return result
    End Get
  End Property

  Private Function ReadRateForTenor(ByVal tenor As Integer) As Double
    Dim result As Double = 0
    If CompanyPricesStore IsNot Nothing Then
      result = CompanyPricesStore.GetSettingValue("", tenor.ToString(), 0, #9/9/9999#)
    End If
    Return result
  End Function

  Private Function ReadDiscountForTenor(ByVal tenor As Integer) As Double
    Dim result As Double = 0
    If CompanyPricesStore IsNot Nothing Then
      result = CompanyPricesStore.GetSettingValue("", tenor.ToString(), 0, #9/9/9999#)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Picks the entry for the expiry month, with January at index 0, and needs Count &gt;= Month. A
  ''' March expiry reads index 2 only if at least three values exist, else 0. The parse uses the
  ''' invariant culture, so "1.5" reads the same under any locale.
  ''' </summary>
  Private Function ReadForwardByMonth(ByVal id As Integer) As Double
    Dim values As ArrayList
    Dim result As Double = 0
    If CompanyPricesStore IsNot Nothing Then
      values = CompanyPricesStore.GetSettingList("", id.ToString(), "")
      If values IsNot Nothing Then
        If values.Count - 1 >= ExpirationDate.Month - 1 Then
          result = Double.Parse(values(ExpirationDate.Month - 1).ToString(), System.Globalization.CultureInfo.InvariantCulture)
        End If
      End If
    End If
    Return result
  End Function

  Private Function ReadSpotByMonth(ByVal id As Integer) As Double
    Dim values As ArrayList
    Dim result As Double = 0
    If CompanyPricesStore IsNot Nothing Then
      values = CompanyPricesStore.GetSettingList("", id.ToString(), "")
      If values IsNot Nothing Then
        If values.Count - 1 >= ExpirationDate.Month - 1 Then
          result = Double.Parse(values(ExpirationDate.Month - 1).ToString(), System.Globalization.CultureInfo.InvariantCulture)
        End If
      End If
    End If
    Return result
  End Function

  ''' <summary>
  ''' True only when DisplayID differs from BaseID and the expiry-month value parses to a non-zero
  ''' number. A missing store, list or month entry gives False.
  ''' </summary>
  Private Function IsFeedStale(ByVal feed As OptionFeedInfo) As Boolean
    Dim values As ArrayList
    Dim result As Boolean = False
    If CompanyPricesStore IsNot Nothing Then
      If feed.DisplayID <> feed.BaseID Then
        values = CompanyPricesStore.GetSettingList("", feed.BTLP_lpID.ToString(), "")
        If values IsNot Nothing Then
          If values.Count - 1 >= ExpirationDate.Month - 1 Then
            If Double.Parse(values(ExpirationDate.Month - 1).ToString(), System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
              result = True
            End If
          End If
        End If
      End If
    End If
    Return result
  End Function

  Private Function GetUnderlyingRate(ByVal priceType As PriceValueTypes) As Double
    Dim result As Double
    Dim data As accountOptionDataCache = GetCachedOptionData(priceType)
    If data IsNot Nothing Then
      result = data.underlyingRate
    Else
      result = 0
    End If
    Return result
  End Function

  ''' <summary>
  ''' priceType only chooses the cache entry; the value always comes from the Bid side of the
  ''' underlying.
  ''' </summary>
  Private Function GetUnderlyingPrice(ByVal priceType As PriceValueTypes) As Double
    Dim result As Double
    Dim data As accountOptionDataCache = GetCachedOptionData(priceType)
    If data IsNot Nothing Then
      result = data.underlying(PriceValueTypes.Bid)
    Else
      result = 0
    End If
    Return result
  End Function

  ''' <summary>
  ''' Like GetUnderlyingPrice but always reads the Ask side of the underlying.
  ''' </summary>
  Private Function GetUnderlyingSpot(ByVal priceType As PriceValueTypes) As Double
    Dim result As Double
    Dim data As accountOptionDataCache = GetCachedOptionData(priceType)
    If data IsNot Nothing Then
      result = data.underlying(PriceValueTypes.Ask)
    Else
      result = 0
    End If
    Return result
  End Function

  ''' <summary>
  ''' Reads the field straight from the cache entry for priceType.
  ''' </summary>
  Private Function GetForwardRate(ByVal priceType As PriceValueTypes) As Double
    Return GetCachedOptionData(priceType).ForwardRate
  End Function

  Private Function GetForwardIntrinsicValue(ByVal priceType As PriceValueTypes) As Double
    Return GetCachedOptionData(priceType).ForwardIntrinsicValue
  End Function

  Private Function GetSpotIntrinsicValue(ByVal priceType As PriceValueTypes) As Double
    Return GetCachedOptionData(priceType).SpotIntrinsicValue
  End Function

  ''' <summary>
  ''' Returns the Trader volatility from the cache entry, or 0 when no entry exists for PriceType.
  ''' </summary>
  Public Function VolatilityUsed(ByVal PriceType As PriceValueTypes) As Double
    Dim result As Double
    Dim data As accountOptionDataCache = GetCachedOptionData(PriceType)
    If data IsNot Nothing Then
      result = data.volatility.Trader
    Else
      result = 0
    End If
    Return result
  End Function

  ''' <summary>
  ''' Without cached data this falls back to the shared EmptyInterestRates value instead of Nothing.
  ''' </summary>
  Public Function IRUsed(ByVal priceType As PriceValueTypes) As InterestRates
    Dim result As InterestRates
    Dim data As accountOptionDataCache = GetCachedOptionData(priceType)
    If data IsNot Nothing Then
      result = data.interestRates
    Else
      result = modSharedFunctions.EmptyInterestRates
    End If
    Return result
  End Function

  Private Function HasAccountData(ByVal priceType As PriceValueTypes) As Boolean
    Dim result As Boolean
    If GetCachedOptionData(priceType) Is Nothing Then
      result = False
    Else
      result = True
    End If
    Return result
  End Function

  ''' <summary>
  ''' TryGetValue leaves result as Nothing when the sorted depth has no list for pricetype.
  ''' </summary>
  Public Function OptionDepth(ByVal pricetype As PriceValueTypes) As accountOptionDataCacheList
    Dim result As accountOptionDataCacheList = Nothing
    getSortedPriceDepth.AccountDataByType.TryGetValue(pricetype, result)
    Return result
  End Function

End Class

End Namespace
