' Converts a price between two currencies using the symbols an IExchangeRate source offers: a
' direct quote, its inverse, or a cross through one intermediate currency. GetExchangeRate drives
' the work: it checks a per-pair CacheEntry, and on a miss resolves which symbols to use through
' GetDirectRate, which asks GetRatePrice for a current or historic bid. The chosen symbol names
' and inverse flags are written back into the CacheEntry by reference, so later calls for the same
' pair skip the search. Prices are cached per pair under a day key from GetLocalDateKey, and all
' recent queries share one fixed key.
Imports FxBPricesInterfaces

Namespace FxBPrices
Public Class CExchangeRate
    ''' <summary>
    ''' Queries older than this many minutes before UTC now count as historic; anything newer uses
    ''' the shared current-rate key.
    ''' </summary>
    Public Const HISTORIC_PRICE_MINUTES As Integer = -5

    ''' <summary>
    ''' The texts of these names are unknown here; each holds its own name as a
    ''' placeholder. CExchangeRate_Base joins two currencies into a symbol name (CCY1, it,
    ''' CCY2), so the pricing server names its symbols with it.
    ''' </summary>
    Public Const CExchangeRate_Base As String = "CExchangeRate_Base"
    Public Const NoPricesFound_Symbol As String = "NoPricesFound_Symbol"
    Public Const CExchangeRateTotal_Symbol As String = "CExchangeRateTotal_Symbol"
    Public Const Cross_ExchangeRate_Base As String = "Cross_ExchangeRate_Base"
    Public Const Same_Symbol_price As String = "Same_Symbol_price"

    ''' <summary>
    ''' Per currency pair, remembers the resolved route (direct symbol, optional cross symbol, each
    ''' with an inverse flag) and the prices found, keyed by day string. IsFetched is set when both
    ''' currencies were equal, so later calls return 1 at once.
    ''' </summary>
    Private Class CacheEntry
        Public IsFetched As Boolean
        Public DirectSymbol As String
        Public HasDirectInverse As Boolean
        Public CrossSymbol As String
        Public HasCrossInverse As Boolean
        Public Prices As Hashtable

        Public Sub New()
            IsFetched = False
            DirectSymbol = ""
            HasDirectInverse = False
            CrossSymbol = ""
            HasCrossInverse = False
            Prices = New Hashtable
        End Sub
    End Class

    ''' <summary>
    ''' Lifetime added to a current rate's EntryDate; with the default of 50, a current rate stored
    ''' for a query at 12:00:00.000 serves later queries only up to 12:00:00.050.
    ''' </summary>
    Public CacheTimeout_CurrentRates_milliseconds As Integer
    ''' <summary>
    ''' When False, non-historic queries skip the cached price lookup, though a remembered route is
    ''' still reused.
    ''' </summary>
    Public UseCache_CurrentRates As Boolean

    ' stores cached IPrices per symbol and convert currency, keyed by local date
    Private CachedExchangeRates As Hashtable

    Private ReadOnly _LocalNow As String = "1970-01-01"

    Public Sub New()
        CacheTimeout_CurrentRates_milliseconds = 50
        UseCache_CurrentRates = True

        CachedExchangeRates = New Hashtable
    End Sub

    ''' <summary>
    ''' Maps a query time to a cache key: a date at least five minutes old gives its "yyyy-MM-dd"
    ''' text, a newer one gives _LocalNow. For example, yesterday 14:00 gives yesterday's date, and
    ''' two minutes ago gives _LocalNow. The time is compared against UTC now.
    ''' </summary>
    Private Function GetLocalDateKey(outDate As Date) As String
        Dim resDate As String = _LocalNow
        If (outDate < DateTime.UtcNow.AddMinutes(HISTORIC_PRICE_MINUTES)) Then
            resDate = Format(outDate, "yyyy-MM-dd")
        End If

        Return resDate
    End Function

    ''' <summary>
    ''' Key is "Symbol,ConvertBase". A missing key returns a fresh CacheEntry that is not stored, so
    ''' callers must assign it back, as GetExchangeRate does at the end.
    ''' </summary>
    Private Property ExRateProducts(ByVal SymbolName As String, ByVal SymbolConvertCurrency As String) As CacheEntry
        Get
            ExRateProducts = CType(CachedExchangeRates(SymbolName & "," & SymbolConvertCurrency), CacheEntry)
            If ExRateProducts Is Nothing Then
                ExRateProducts = New CacheEntry
            End If
            Return ExRateProducts
        End Get
        Set(ByVal value As CacheEntry)
            CachedExchangeRates(SymbolName & "," & SymbolConvertCurrency) = value
        End Set
    End Property

    Public Function GetExchangeRate(ByVal Symbol As String, ByVal ConvertBase As String, ByVal dateQuery As Date, _
                                    ByVal rateObj As IExchangeRate) As IPrices

        Dim retIPrices As IPrices = Nothing

        '   getting cache to rateObj
        Dim cacheObj As CacheEntry = ExRateProducts(Symbol, ConvertBase)

        ' Future query times are clamped to the server's clock, so they can never be treated as
        ' historic.
        Dim serverDate As Date = rateObj.ServerDateTime()
        If dateQuery > serverDate Then
            dateQuery = serverDate
        End If

        Dim localDateResult As String = GetLocalDateKey(dateQuery)

        Dim CurrentOutOfDate As Boolean
        ' Only a day-string key marks a historic query; this flag later picks historic or current
        ' fetches and the EntryDate rule.
        If localDateResult <> _LocalNow Then
            CurrentOutOfDate = True
        Else
            CurrentOutOfDate = False
        End If

        ' Both currencies were found equal earlier, so a fresh price of 1 is built without any
        ' lookup.
        If cacheObj.IsFetched Then
            retIPrices = New CPrices(Nothing)
            retIPrices.PriceData(PriceValueTypes.Bid) = 1
            retIPrices.BankName = Same_Symbol_price
            retIPrices.TradeDate = rateObj.ServerDateTime()
            retIPrices.EntryDate = rateObj.ServerDateTime().AddYears(1)
        ElseIf CurrentOutOfDate Or UseCache_CurrentRates Then
            ' checks cache for this day
            retIPrices = CType(cacheObj.Prices(localDateResult), CPrices)
            If retIPrices IsNot Nothing Then
                ' This renames the shared cached object itself, so earlier holders of it see the
                ' new label too.
                retIPrices.BankName = "Cached"
                If dateQuery > retIPrices.EntryDate Then
                    retIPrices = Nothing
                End If
            End If
        End If

        ' Checked after the cache step, so even a cache hit is dropped when the source lists no
        ' symbols.
        If (rateObj.Symbols() Is Nothing) OrElse (rateObj.Symbols().Count() = 0) Then
            Return Nothing
        End If

        If retIPrices Is Nothing Then
            Dim symbolName As String = Nothing
            Dim crossPrices As IPrices

            ' A remembered route is replayed: the direct leg alone, or the direct leg times the
            ' cross leg, and the whole result is Nothing if the cross leg fails.
            If cacheObj.DirectSymbol.Length > 0 Then
                ' the symbols were already found before
                retIPrices = GetRatePrice(cacheObj.DirectSymbol, cacheObj.HasDirectInverse, rateObj, dateQuery, CurrentOutOfDate)
                If retIPrices IsNot Nothing Then
                    retIPrices.BankName = "Cached cross rate"
                    If cacheObj.CrossSymbol.Length <= 0 Then
                        retIPrices.BankName = "Cached direct rate"
                    Else
                        crossPrices = GetRatePrice(cacheObj.CrossSymbol, cacheObj.HasCrossInverse, rateObj, dateQuery, CurrentOutOfDate)
                        If crossPrices IsNot Nothing Then
                            retIPrices.PriceData(PriceValueTypes.Bid) = retIPrices.PriceData(PriceValueTypes.Bid) * crossPrices.PriceData(PriceValueTypes.Bid)
                        Else
                            retIPrices = Nothing
                        End If
                    End If
                End If
            Else
                Dim startDevisa As Integer

                If rateObj.Symbols().Contains(Symbol) Then
                    Dim cSymbol As ISymbol = Nothing
                    cSymbol = rateObj.Symbols()(Symbol)
                    ' Prefers the symbol's BaseCurrency. Otherwise it takes three characters
                    ' starting one past where CExchangeRate_Base begins, but only when exactly
                    ' three characters remain from there; e.g. a length-10 name with the separator
                    ' at index 6 yields Substring(7, 3).
                    symbolName = Trim(cSymbol.SymbolLongName)
                    startDevisa = symbolName.IndexOf(CExchangeRate_Base)
                    If (cSymbol.BaseCurrency IsNot Nothing) AndAlso (cSymbol.BaseCurrency.Length > 0) Then
                        symbolName = cSymbol.BaseCurrency
                    ElseIf (startDevisa >= 0) And Len(symbolName) - (startDevisa + 1) = 3 Then
                        symbolName = symbolName.Substring(startDevisa + 1, 3)
                    End If
                Else
                    symbolName = Symbol
                    startDevisa = symbolName.IndexOf(CExchangeRate_Base)
                    '   ex: EURUSD =X => takes the denomination after the base
                    If (startDevisa >= 0) And Len(symbolName) - (startDevisa + 1) = 3 Then
                        symbolName = symbolName.Substring(startDevisa + 1, 3)
                    End If
                End If

                ' Clears any old cross leg before discovery so a direct success does not replay a
                ' stale cross symbol.
                cacheObj.CrossSymbol = ""
                cacheObj.HasCrossInverse = False

                ' Passes the cache fields ByRef, so a direct or inverse hit records its route, and
                ' equal currencies set IsFetched.
                retIPrices = GetDirectRate(symbolName, ConvertBase, dateQuery, rateObj, CurrentOutOfDate, _
                                           cacheObj.DirectSymbol, cacheObj.HasDirectInverse, cacheObj.IsFetched)

                If retIPrices Is Nothing Then
                    ' All currencies that can be used for a cross rate
                    Dim CurrenciesListFrom As New ArrayList
                    CurrenciesListFrom.Add(NoPricesFound_Symbol)
                    CurrenciesListFrom.Add(CExchangeRateTotal_Symbol)
                    CurrenciesListFrom.Add(Cross_ExchangeRate_Base)
                    CurrenciesListFrom.Add("XXX")
                    CurrenciesListFrom.Add("XTS")

                    Dim crossBase As String = ""

                    For i As Integer = 0 To CurrenciesListFrom.Count - 1
                        Dim FromBase As String = CStr(CurrenciesListFrom(i))
                        Dim baseFromSymbol As ISymbol = Nothing
                        Dim baseToSymbol As ISymbol = Nothing
                        Dim quoteFromSymbol As ISymbol = Nothing
                        Dim quoteToSymbol As ISymbol = Nothing

                        If rateObj.Symbols().Contains(FromBase & CExchangeRate_Base & symbolName) Then
                            baseFromSymbol = rateObj.Symbols()(FromBase & CExchangeRate_Base & symbolName)
                        End If
                        If rateObj.Symbols().Contains(symbolName & CExchangeRate_Base & FromBase) Then
                            baseToSymbol = rateObj.Symbols()(symbolName & CExchangeRate_Base & FromBase)
                        End If
                        If rateObj.Symbols().Contains(FromBase & CExchangeRate_Base & ConvertBase) Then
                            quoteFromSymbol = rateObj.Symbols()(FromBase & CExchangeRate_Base & ConvertBase)
                        End If
                        If rateObj.Symbols().Contains(ConvertBase & CExchangeRate_Base & FromBase) Then
                            quoteToSymbol = rateObj.Symbols()(ConvertBase & CExchangeRate_Base & FromBase)
                        End If

                        ' both denominations of the cross rate exist
                        If ((baseFromSymbol IsNot Nothing) Or (baseToSymbol IsNot Nothing)) And ((quoteFromSymbol IsNot Nothing) Or (quoteToSymbol IsNot Nothing)) Then
                            crossBase = FromBase
                            Exit For
                        End If
                    Next

                    If crossBase.Length > 0 Then
                        Dim retIPricesFrom As IPrices
                        Dim retIPricesSymbol As IPrices

                        ' Literal False is passed for the ByRef isSameSymbol, so an equal-currency
                        ' leg does not set IsFetched. Each leg stores its route in the matching
                        ' cache fields.
                        retIPricesFrom = GetDirectRate(symbolName, crossBase, dateQuery, rateObj, CurrentOutOfDate, _
                                                       cacheObj.DirectSymbol, cacheObj.HasDirectInverse, False)
                        retIPricesSymbol = GetDirectRate(crossBase, ConvertBase, dateQuery, rateObj, CurrentOutOfDate, _
                                                         cacheObj.CrossSymbol, cacheObj.HasCrossInverse, False)

                        If (retIPricesFrom IsNot Nothing) And (retIPricesSymbol IsNot Nothing) Then
                            retIPrices = New CPrices(Nothing)
                            ' Cross bid is the product of the legs, e.g. 0.8 × 1.5 = 1.2.
                            retIPrices.PriceData(PriceValueTypes.Bid) = retIPricesFrom.PriceData(PriceValueTypes.Bid) * retIPricesSymbol.PriceData(PriceValueTypes.Bid)
                            retIPrices.BankName = "Cross rate"
                        Else
                            ' Forgetting the direct leg forces full discovery again on the next
                            ' call instead of replaying a half route.
                            cacheObj.DirectSymbol = ""
                        End If
                    End If
                End If

                If retIPrices Is Nothing Then
                    rateObj.Log(NoPricesFound_Symbol & "  Error: " & " Symbol not supported, symbol wasn't able to compute a cross or inverted exchange rate: error came from: " & symbolName & " ; " & ConvertBase & ".")
                End If
            End If

            If retIPrices IsNot Nothing Then
                ' Rounding to six places happens after any multiplication or inversion; e.g. 1/3
                ' becomes 0.333333.
                retIPrices.PriceData(PriceValueTypes.Bid) = System.Math.Round(retIPrices.PriceData(PriceValueTypes.Bid), 6)

                If Not CurrentOutOfDate Then
                    ' A current rate expires CacheTimeout milliseconds after its query; a historic
                    ' one keeps the query time itself as its limit.
                    retIPrices.EntryDate = dateQuery.AddMilliseconds(CacheTimeout_CurrentRates_milliseconds)
                Else
                    retIPrices.EntryDate = dateQuery
                End If

                ' Stored before the label suffix is added, but the same object is stored, so the
                ' cached copy also gets the suffix.
                AddToCache(Symbol, ConvertBase, dateQuery, retIPrices, cacheObj)

                If Not CurrentOutOfDate Then
                    retIPrices.BankName &= " (current)"
                Else
                    retIPrices.BankName &= " (historic)"
                End If
            End If

            ' Needed because the getter may have returned an unstored new entry; without this the
            ' route and prices would be lost.
            ExRateProducts(Symbol, ConvertBase) = cacheObj
        End If

        Return retIPrices
    End Function

    Public Sub SetExchangeRateCache(ByVal Symbol As String, ByVal ConvertBase As String, ByVal dateQuery As Date, ByVal exRate As IPrices)
        ' When you are setting it, you should always add by reference
        AddToCache(Symbol, ConvertBase, dateQuery, exRate, ExRateProducts(Symbol, ConvertBase))
    End Sub

    Private Sub AddToCache(ByVal Symbol As String, ByVal ConvertBase As String, ByVal dateQuery As Date, _
                           ByRef retPrices As IPrices, ByRef cacheObj As CacheEntry)

        Dim localDateResult As String = GetLocalDateKey(dateQuery)
        cacheObj.Prices(localDateResult) = retPrices
    End Sub

    ''' <summary>
    ''' Looks up Symbol+separator+ConvertBase, then the reversed pair with isInverse set. outSymbol
    ''' and isInverse are ByRef results; both are reset to "" and False when no usable price comes
    ''' back. Equal currencies give a price of 1 with no lookup.
    ''' </summary>
    Private Function GetDirectRate(ByVal Symbol As String, ByVal ConvertBase As String, ByVal dateQuery As Date, _
                                   ByVal rateObj As IExchangeRate, ByVal currentOutOfDate As Boolean, _
                                   ByRef outSymbol As String, ByRef isInverse As Boolean, ByRef isSameSymbol As Boolean) As IPrices
        Dim cSymbol As ISymbol = Nothing
        Dim retIPrices As IPrices = Nothing

        If Symbol.Equals(ConvertBase) Then
            retIPrices = New CPrices(Nothing)
            retIPrices.PriceData(PriceValueTypes.Bid) = 1
            isSameSymbol = True
        Else
            outSymbol = Symbol & CExchangeRate_Base & ConvertBase
            ' When the joined name equals CExchangeRateTotal_Symbol, the name
            ' Cross_ExchangeRate_Base is looked up instead and treated as inverted.
            If outSymbol = CExchangeRateTotal_Symbol Then
                outSymbol = Cross_ExchangeRate_Base
                isInverse = True
            End If

            If rateObj.Symbols().Contains(outSymbol) Then
                cSymbol = rateObj.Symbols()(outSymbol)
            End If

            If cSymbol Is Nothing Then
                ' tries the inverted exchange rate
                isInverse = True
                outSymbol = ConvertBase & CExchangeRate_Base & Symbol
                If rateObj.Symbols().Contains(outSymbol) Then
                    cSymbol = rateObj.Symbols()(outSymbol)
                End If
            End If

            If cSymbol IsNot Nothing Then
                retIPrices = GetRatePrice(outSymbol, isInverse, rateObj, dateQuery, currentOutOfDate)
                If retIPrices Is Nothing Then
                    outSymbol = ""
                    isInverse = False
                End If
            Else
                outSymbol = ""
                isInverse = False
            End If
        End If

        Return retIPrices
    End Function

    ''' <summary>
    ''' Copies only the bid into a new CPrices stamped with the query time; isHistoric picks a dated
    ''' fetch or the current one.
    ''' </summary>
    Private Function GetRatePrice(ByVal symbolThis As String, ByVal isInverse As Boolean, _
                                  ByVal exchangeRateObject As IExchangeRate, ByVal dateQuery As Date, _
                                  ByVal isHistoric As Boolean) As IPrices
        Dim res As IPrices = Nothing
        Dim outTentativeExRate As IPrices = Nothing

        If isHistoric Then
            ' gets exchange rate for this given date and time
            outTentativeExRate = exchangeRateObject.GetHistoricPrice(symbolThis, dateQuery)
        Else
            ' gets the current exchange rate
            outTentativeExRate = exchangeRateObject.GetCurrentPrice(symbolThis)
        End If

        If outTentativeExRate IsNot Nothing Then
            ' A bid of zero or below counts as no price, which also keeps the inversion below from
            ' dividing by zero.
            If outTentativeExRate.PriceData(PriceValueTypes.Bid) > 0 Then
                res = New CPrices(Nothing)
                res.PriceData(PriceValueTypes.Bid) = CType(outTentativeExRate, CPrices).PriceData(PriceValueTypes.Bid)
                res.TradeDate = dateQuery

                If isInverse Then
                    ' Inverts a reversed quote, e.g. a listed bid of 1.25 becomes 0.8.
                    res.PriceData(PriceValueTypes.Bid) = 1 / res.PriceData(PriceValueTypes.Bid)
                End If
            End If
        End If

        Return res
    End Function

End Class
End Namespace
