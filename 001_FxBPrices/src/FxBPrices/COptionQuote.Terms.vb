' Holds the option's terms: its call/put type, whether it is quoted by strike or by delta, its
' valuation, delivery, settlement and expiry dates, and its cut time. Strike and delta share two
' nullable fields. DiscountRate holds the strike and CachedRate holds the delta, and setting
' either one clears the other. The effective option date is resolved in a fixed order: the Mid
' account cache, then the override date, then the valuation date, then the company's estimated
' closing time or UtcNow. Expiry and cut time come from the model settings cache when one is
' present, and otherwise from the context's expiry date.
Option Strict On
Imports FxBPricesInterfaces


Namespace FxBPrices

    Partial Public Class COptionQuote
        Implements FxBPricesInterfaces.IOptionQuote

        Private pOptionType As fxbOptionType

        ''' <summary>
        ''' Uses the feed recorded in the account cache for this price type when account data
        ''' exists, and otherwise the first feed info. SettingsFeedInfoUsed follows the same rule
        ''' but returns the whole feed object.
        ''' </summary>
        Public Function SettingsFeedUsed(ByVal PriceType As FxBPricesInterfaces.PriceValueTypes) As Integer
            If HasAccountData(PriceType) Then
                Return GetCachedOptionData(PriceType).feedInfoUsed.DisplayID
            End If
            Return firstFeedInfo().DisplayID
        End Function

        Public Function SettingsFeedInfoUsed(ByVal PriceType As FxBPricesInterfaces.PriceValueTypes) As OptionFeedInfo
            If HasAccountData(PriceType) Then
                Return GetCachedOptionData(PriceType).feedInfoUsed
            End If
            Return firstFeedInfo()
        End Function

        ''' <summary>
        ''' Reads the exception stored on the price levels for this type while holding the sorted
        ''' depth's SyncRoot lock. Returns Nothing when no levels exist for the type.
        ''' </summary>
        Public Function PriceException(ByVal priceType As PriceValueTypes) As Exception
            With getSortedPriceDepth()
                SyncLock .SyncRoot
                    Dim l As priceDataLevels = Nothing
                    If .PriceLevelsByType.TryGetValue(priceType, l) Then
                        Return l.Exception
                    End If
                End SyncLock
            End With
            Return Nothing
        End Function

        Public ReadOnly Property internalOptionType() As fxbOptionType
            Get
                ' For a non-regular contract style, the effective type comes from the product
                ' text. A Call stays Call only if its call product matches GetProductText(1,
                ' False), and otherwise becomes Put. A Put becomes Call when its put product
                ' differs from that text. Regular contracts return OptionType unchanged.
                If ContractStyle.GetValueOrDefault() <> OptionContractStyle.Regular Then
                    If OptionType = fxbOptionType.Call_ Then
                        If CallProduct() = GetProductText(1, False) Then
                            Return fxbOptionType.Call_
                        End If
                        Return fxbOptionType.Put
                    End If
                    If PutProduct() <> GetProductText(1, False) Then
                        Return fxbOptionType.Call_
                    End If
                    Return fxbOptionType.Put
                End If
                Return OptionType
            End Get
        End Property

        Public Property OptionType() As fxbOptionType Implements IOptionQuote.OptionType
            Get
                Return pOptionType
            End Get
            Set(ByVal value As fxbOptionType)
                ' Keeps the stored delta's sign in step with the type. Switching to Put turns 0.25
                ' into -0.25, and switching to Call turns -0.25 into 0.25. A zero delta is left
                ' unchanged.
                If CachedRate.HasValue Then
                    If CachedRate > 0 AndAlso value = fxbOptionType.Put Then
                        CachedRate = -1 * CachedRate
                    End If
                    If CachedRate < 0 AndAlso value = fxbOptionType.Call_ Then
                        CachedRate = Math.Abs(CachedRate.GetValueOrDefault)
                    End If
                End If
                Me.pOptionType = value
            End Set
        End Property

        Private ReadOnly Property IsUsingStrike() As Boolean
            Get
                ' Strike mode holds when no delta is stored or when a strike is present.
                Return Not CachedRate.HasValue OrElse DiscountRate.HasValue
            End Get
        End Property

        Public Property StrikePrice() As Double Implements IOptionQuote.StrikePrice
            Get
                If IsUsingStrike Then
                    Return DiscountRate.GetValueOrDefault
                End If
                ' Reading the strike in delta mode is an error. Use SetStrikeFromDelta to convert
                ' a delta into a strike.
                Throw New Exception("Trying to read strike price when delta is used by option")
            End Get
            Set(ByVal value As Double)
                DiscountRate = value
                CachedRate = Nothing
            End Set
        End Property
        Sub SetStrikeFromDelta(newDelta As Double) Implements IOptionQuote.SetStrikeFromDelta
            ' Order matters here. Setting the delta first switches to delta mode and fixes the
            ' type, so the greek strike is computed from it. Assigning StrikePrice then clears
            ' CachedRate, which leaves the option in strike mode.
            Me.Delta = newDelta
            Me.StrikePrice = GreekData(GreekValueTypes.Strike)
        End Sub

        Public Property Delta() As Double Implements IOptionQuote.Delta
            Get
                If IsUsingStrike Then
                    Throw New Exception("Trying to read delta price when strike price is used by option")
                End If
                ' The sign comes from OptionType rather than from the stored value, so a Put
                ' always reads as negative and a Call as non-negative.
                Return ApplyOptionSign(CachedRate.GetValueOrDefault)
            End Get
            Set(ByVal value As Double)
                DiscountRate = Nothing
                CachedRate = value
                ' A negative delta selects Put, and zero or a positive delta selects Call. The
                ' OptionType setter then finds the sign already matching and leaves CachedRate
                ' unchanged.
                If value < 0 Then
                    OptionType = fxbOptionType.Put
                Else
                    OptionType = fxbOptionType.Call_
                End If
            End Set
        End Property

        Private Function ApplyOptionSign(ByVal rawDelta As Double) As Double
            If OptionType = fxbOptionType.Put Then
                Return -1 * Math.Abs(rawDelta)
            Else
                Return Math.Abs(rawDelta)
            End If
        End Function

        Friend Shared Function ResolveOptionDate(ByVal optionDate As Date?, ByRef prices As CCompanyPrices) As Date
            Dim d As Date = optionDate.GetValueOrDefault
            ' With no date supplied, the result is UtcNow when there is no prices object, and
            ' otherwise the company's estimated closing time. prices is passed ByRef but never
            ' reassigned.
            If Not optionDate.HasValue Then
                If prices Is Nothing Then
                    d = Date.UtcNow
                Else
                    d = prices.estimateClosingTime()
                End If
            End If
            Return d
        End Function

        Public ReadOnly Property DateOfOption() As Date Implements IOptionQuote.DateOfOption
            Get
                Return GetEffectiveDateOfOption(True)
            End Get
        End Property

        Private ReadOnly Property GetEffectiveDateOfOption(ByVal useCache As Boolean) As Date
            Get
                ' Resolution order: first the Mid-price account cache date (only when useCache is
                ' true), then OverrideDateOfOption, then ValuationDate through ResolveOptionDate.
                If useCache Then
                    Dim cache As accountOptionDataCache = GetCachedOptionData(PriceValueTypes.Mid)
                    If cache IsNot Nothing Then
                        Return cache.DateOfOption
                    End If
                End If
                If OverrideDateOfOption.HasValue Then
                    Return OverrideDateOfOption.GetValueOrDefault
                End If
                Return ResolveOptionDate(ValuationDate, CompanyPricesStore)
            End Get
        End Property


        Private ReadOnly Property OptionIsCurrent() As Boolean
            Get
                ' True only when neither an override date nor a valuation date is set.
                If OverrideDateOfOption.HasValue Then
                    Return False
                End If
                If ValuationDate Is Nothing Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property DeliveryDate() As Date Implements IOptionQuote.DeliveryDate
            Get
                ' Without company prices or a calendar, this returns a fixed date instead of a
                ' computed one. Otherwise the delivery date is derived from ExpirationDate for the
                ' symbol's currency pair.
                If _companyPrices IsNot Nothing AndAlso _companyPrices.Calendar IsNot Nothing Then
                    With SymbolObject()
                        Return _companyPrices.Calendar.DeliveryDate(.CCY1, .CCY2, ExpirationDate).Date
                    End With
                End If
                Return #1/1/2000#
            End Get
        End Property

        Public ReadOnly Property SettlementDate() As Date Implements IOptionQuote.SettlementDate
            Get
                If _companyPrices IsNot Nothing AndAlso _companyPrices.Calendar IsNot Nothing Then
                    With SymbolObject()
                        ' Settlement is the spot date of the effective option date, not of the
                        ' expiry.
                        Return _companyPrices.Calendar.SpotDate(.CCY1, .CCY2, GetEffectiveDateOfOption(True)).Date
                    End With
                End If
                Return #1/1/2000#
            End Get
        End Property

        Public Property CutTime() As TimeSpan Implements IOptionQuote.CutTime
            Get
                ' An explicitly set RefreshInterval takes priority. Otherwise, with model settings
                ' and a cache, the cut time is the time of day of the cached expiration. With only
                ' a cache, an indexed lookup on CPricesSettings by expiry date (Date.MinValue if
                ' none) supplies it. Falling through returns the stored interval, or zero when
                ' none is set.
                If Not RefreshInterval.HasValue Then
                    Dim c As IPricesSettings = lookupModel0Cache()
                    If OptionContext.ModelSettings IsNot Nothing AndAlso c IsNot Nothing Then
                        Return c.ExpirationDate.TimeOfDay
                    End If
                    If c IsNot Nothing Then
                        Return CType(c, CPricesSettings)(OptionContext.ExpiryDate.GetValueOrDefault(Date.MinValue))
                    End If
                End If
                Return RefreshInterval.GetValueOrDefault(Date.MinValue.TimeOfDay())
            End Get
            Set(ByVal value As TimeSpan)
                RefreshInterval = value
            End Set
        End Property

        Public Property ExpirationDate() As Date Implements IOptionQuote.ExpirationDate
            Get
                ' With model settings, the expiry comes entirely from the model cache, or
                ' Date.MinValue if the cache is absent. Otherwise the time part of the context
                ' expiry is discarded and replaced by CutTime.
                If OptionContext.ModelSettings IsNot Nothing Then
                    Dim c As IPricesSettings = lookupModel0Cache()
                    If c IsNot Nothing Then
                        Return c.ExpirationDate
                    End If
                    Return Date.MinValue
                End If
                Dim x As Date? = OptionContext.ExpiryDate
                Dim d As Date = x.GetValueOrDefault(Date.MinValue)
                Return d.Date + CutTime
            End Get
            Set(ByVal value As Date)
                OptionContext.SetExpiryDate(value)
                ' Clearing RefreshInterval makes CutTime fall back to the settings-derived value
                ' for the new expiry.
                RefreshInterval = Nothing
            End Set
        End Property

        Public ReadOnly Property DaysToExpire() As Double Implements IOptionQuote.DaysToExpire
            Get
                ' Counts fractional calendar days from the effective option date to expiry,
                ' passing empty currency arguments. DaysToExpireWhole passes the symbol's pair
                ' instead. Unlike the delivery and settlement dates, both dereference
                ' _companyPrices.Calendar without a check.
                Return _companyPrices.Calendar.CalendarDaysFractional(GetEffectiveDateOfOption(True), ExpirationDate, "", "")
            End Get
        End Property

        Public ReadOnly Property DaysToExpireWhole() As Long Implements IOptionQuote.DaysToExpireWhole
            Get
                With SymbolObject()
                    Return _companyPrices.Calendar.CalendarDaysCount(GetEffectiveDateOfOption(True), ExpirationDate, .CCY1, .CCY2)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Zero passes through unchanged, and each bound applies only when it is positive, so 0
        ''' disables it. With bounds 0.1 and 0.5, a value of 0.7 becomes 0.5 and 0.05 becomes 0.1.
        ''' With a lower bound of 0, -3 stays -3.
        ''' </summary>
        Private Shared Function ClampToRange(ByVal LowerBound As Double, ByVal UpperBound As Double, ByVal Value As Double) As Double
            If Value = 0 Then
                Return 0
            End If
            Dim result As Double = Value
            If LowerBound > 0 And result < LowerBound Then
                result = LowerBound
            End If
            If UpperBound > 0 And result > UpperBound Then
                result = UpperBound
            End If
            Return result
        End Function


    End Class

End Namespace
