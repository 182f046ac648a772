Namespace FxBPricesInterfaces

    ''' <summary>
    ''' Which price of a symbol or option. Members that stand on one line are spellings of one value.
    ''' The bid is 0: the order ticket reads a symbol's first price as PriceData(0).
    ''' </summary>
    Public Enum PriceValueTypes
        NoPriceValueType = -1
        Bid
        pvBid = Bid : BidPrice = Bid : PriceValueBid = Bid : fxbBestBidPrice = Bid : ptPrice_Bid = Bid
        Ask
        pvAsk = Ask : Offer = Ask : Ofr = Ask : AskPrice = Ask : PriceValueAsk = Ask : fxbBestOfferPrice = Ask : ptPrice_Ask = Ask
        Mid
        pvMid = Mid
        PriceValueLast
        last = PriceValueLast : ptPrice_Price = PriceValueLast
        high
        ePriceHigh = high : ptPrice_High = high
        low
        ePriceLow = low : ptPrice_Low = low
        open
        ePriceOpen = open : ptPrice_Open = open
        ePriceClose
        OptionAsk
        FeedUsed
        SecondFeed
        dealable_bid
        side_ask
        longPointsBid
        longPointsOffer
        longSpreadPoints
        shortPointsBid
        shortPointsOffer
        shortSpreadPoints
    End Enum

    Public Enum fxbOptionType
        Unknown = 0
        fxbNone = Unknown
        Call_
        [CALL] = Call_ : fxbCall = Call_ : fxbCallOption = Call_ : fxbOptionCall = Call_ : fxOptionCall = Call_
        Put
        fxbPut = Put : fxbPutOption = Put : fxbOptionPut = Put : fxOptionPut = Put
        fxbOption
    End Enum

    Public Enum GreekValueTypes
        Premium
        Delta
        Gamma
        Vega
        Theta
        Rho
        Phi
        psi = Phi
        Strike
    End Enum

    ''' <summary>
    ''' The order matters: ExternalFeed To ManualFeed is a range.
    ''' </summary>
    Public Enum FeedTypes
        off
        spot
        spotInSpot
        spotInFwd
        swap
        fwd
        barrier
        aggregate_spot
        aggregate_mid
        ExternalFeed
        GscPlugin
        ManualFeed
    End Enum

    Public Enum AggregateFeedType
        None
    End Enum

    Public Enum FxBXMLFormat
        FxB_LEGACY_XML
        FxB_OPTIONS_ROOT_XML
        fbxErrorString
    End Enum

    Public Enum HedgeType
        None
    End Enum

    ''' <summary>
    ''' Account data; stored under Byte keys.
    ''' </summary>
    Public Enum SAMDataValues As Byte
        eAskQty
        eRateOld
        eRate
        eSwapPrice
        eMSFactor
        eBidCorrection
        eSpreadFactor
        eSpread10MM
        eSpreadCorrection
        eBidCorrectionOld
        CalculatedAvailableCash
        CalculatedUsedMargin
        Equity
        FreeMargin
        OpenPositionvalue
        DefaultMarginPercentSpot
        DefaultMarginPercentOption
        MinTradingIncrement
        SAM_LongInterest
        SAM_ShortInterest
        SAM_Spot
        SelectMidchangeTrigger
        lotSizeShares
    End Enum

    Public Enum PriceDataStatus
        Valid
        ok = Valid
        NoRate
        NoOffer
        bad
    End Enum

    Public Enum CalcValueTypes
        point
        ptPrice_Chg = point
        percent
        ptPrice_PC = percent
        range
        ptPrice_Range = range
        high_low_mid
        ptPrice_Avg = high_low_mid
        spread
    End Enum

    Public Enum OptionCalcValueTypes
        ImpliedVolatility
        volatility
        skew
        percentProbability
    End Enum

    Public Enum AssetTypes
        fxbapDefault
        fxbapContractForDifferences
    End Enum

    ''' <summary>
    ''' Pricing-model settings; stored under Byte keys.
    ''' </summary>
    Public Enum SettingValueTypes As Byte
        AtmVolatility
        PutSkew
        CallSkew
        PutCurvature
        CallCurvature
        SmileWing
        SmileCutoff
        MinSpreadBBA
        ModelNumber
        EnableEntryPrices
        AutomaticCalcExpiryDate
        EXP_Expiry
        EXP_ExpiryDays
        strikeStep
    End Enum

    Public Enum NoDataHandlingMode
        NullResults_Default
        returnMinValue
        throwException
        ALWAYS
    End Enum

    <Flags>
    Public Enum ExportOptionValues
        None = 0
    End Enum

    Public Enum OptionContractStyle
        Regular
    End Enum

    Public Enum genericStatus
        Failed = 0
        Success
        OutOfRange
        InvalidInterpolationData
    End Enum

    ''' <summary>
    ''' Kinds of data the trading server pushes to its clients.
    ''' </summary>
    Public Enum fxbEventType
        AccountInfo
        SerializedConfiguration
        LPConfiguration
        DealerFlow
        FullSpread
        ServerMessage
        SerializedOrders
        ExecutionStatus
        QuoteResponse
        QuoteRequestStatus
        ReportResult
    End Enum

End Namespace
