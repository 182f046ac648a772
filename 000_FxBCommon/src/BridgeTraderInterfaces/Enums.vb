Namespace BridgeTraderInterfaces

    ''' <summary>
    ''' Members that stand on one line are spellings of one value. The ticket reads a stop as 2 and
    ''' a limit as 4, the position types that allow them; its stop is also the stop-limit it checks
    ''' and the market-if-touched a stop position's type gives back.
    ''' </summary>
    Public Enum BridgeTraderOrderType
        NotSet = 0
        Unknown
        [STOP]
        StopOrder = [STOP] : BT_ORDER_TYPE_STOP = [STOP] : StopLimit = [STOP] : MarketIfTouched = [STOP]
        MARKET
        MarketOrder = MARKET : BT_ORDER_TYPE_MARKET = MARKET
        LIMIT
        LimitOrder = LIMIT : BT_ORDER_TYPE_LIMIT = LIMIT
        OCO
        EXERCISE
        GTC
        Day
        Week
        Close
        Move
        Indicative
        LimitCloseToday
        LimitWeek
        MarketClose
        StopCloseToday
        StopWeek
    End Enum

    ''' <summary>
    ''' Zero means not set. Members that stand on one line are spellings of one value.
    ''' </summary>
    Public Enum BridgeTraderTimeInForce
        None = 0
        unset = None : undefined = None : MARKET = None
        Unknown
        Day
        END_OF_DAY = Day : EndOfDay = Day : GoodTilEndOfDay = Day : BT_TIME_IN_FORCE_END_OF_DAY = Day
        GTC
        GOOD_UNTIL_CANCEL = GTC : GoodTilCancel = GTC : GoodUntilCancel = GTC : until_cancelled = GTC : BT_TIME_IN_FORCE_GOOD_UNTIL_CANCELED = GTC
        GOOD_UNTIL_WEEK
        GoodToWeek = GOOD_UNTIL_WEEK
        IOC
        FOK
        BT_TIME_IN_FORCE_AT_THE_OPEN
        BT_TIME_IN_FORCE_SPECIFIED_DATE
    End Enum

    ''' <summary>
    ''' What an order type and a time in force make together.
    ''' </summary>
    Public Enum BridgeTraderPositionType
        Unknown = 0
        Market
        LimitGTC
        LimitIOC
        LimitFOK
        StopGTC
        StopIOC
        StopFOK
        OCO
        OCOGTC
        OCOIOC
        OCOFOK
    End Enum

    Public Enum BridgeTraderBuyIndicator
        NotSet = 0
        Buy
        BT_BUY = Buy
        Sell
        BT_SELL = Sell
    End Enum

    Public Enum BridgeTraderOptionType
        NotOption = 0
        [Call]
        Call_ = [Call] : bCall = [Call] : call_option = [Call]
        Put
        bPut = Put
    End Enum

    Public Enum BridgeTraderTxnTypes
        SpotTrade
        OptionTrade
    End Enum

    Public Enum BridgeTraderPersonTypes
        ptMarketMaker
        Advisor
        BridgeTraderAdmin
        CallCenterRep
        ForeignExchangeTraderCustomer
        MultiFirmRep
        ThirtyForexCustomer
        tbrptClerk
        tbrptTellerAgent
    End Enum

    Public Enum BridgeTraderTraderTypes
        beTraderTypeNone = 0
        beTraderTypeAdministrative
        FX_HiTouch
    End Enum

    Public Enum BridgeTraderReportCoverages
        Daily
        dtd = Daily
        Monthly
        mtd = Monthly
        Annual
        ytd = Annual
        itd
        PermitDateSelection
        month1
        month3
        year1
        year2
        year5
        CoverageForwardClosedToday
        CoverageForwardClosedAll
        CoverageForwardClosedNoTrade
    End Enum

    Public Enum BridgeTraderReportFormats
        HTML
    End Enum

    Public Enum BridgeTraderServerEvents
        SessionExpired
        MarkToMarketDone
    End Enum

    ''' <summary>
    ''' Error numbers of Init's failures.
    ''' </summary>
    Public Enum BridgeTraderErrorCodes
        btLoginFailed = vbObjectError + 10011
        btInvalidLogin
    End Enum

    Public Enum BridgeTraderProcessIndicator
        ProcessCashComplete
        ProcessCloseComplete
        ProcessOrderCancel
    End Enum

    Public Enum BridgeTraderAppVersionType
        None
    End Enum

    Public Enum BridgeTraderBookType
        None
    End Enum

    Public Enum QuoteStatus
        None
    End Enum

    Public Enum OptionStrategies
        None = 0
        Vanilla
        KnockOut
        OptionStrategyKnockOut = KnockOut
    End Enum

End Namespace
