namespace Models
{
    /// <summary>
    /// What an order ticket or order action is opened for. The names at the end are spellings the
    /// ticket reads as the operation they are set to.
    /// </summary>
    public enum PTOrderOperationType
    {
        newOrder,
        Buy,
        Sell,
        offer,
        open_buy,
        open_offer,
        buySpot,
        sellSpot,
        buyCall,
        sellCall,
        buyIfDone,
        change,
        BeginChangeOrder,
        Close,
        BeginClosePosition,
        CLOSE_SINGLE_POSITION,
        Cancel,
        Margin,
        FILL_AND_HEDGE,
        FILL_AND_REVERSE,
        CashBuySellJump,
        SpotBuySellJump,
        optionBuySellJump,
        NewCrossModifyOrderFromBlotter,
        NewCrossModifyOrderFromOrderDepth,
        Open = CashBuySellJump, ptOp_Trade = CashBuySellJump,
        ChangeOrder = change,
        AMMEND_LIMIT_PRICE_ORDER = Close
    }

    /// <summary>
    /// Bar duration of a price chart.
    /// </summary>
    public enum PriceBarDurationCommandIDs
    {
        Ticks,
        OneMinute,
        TwoMinutes,
        FiveMinutes,
        FifteenMinutes,
        ThirtyMinutes,
        SixtyMinutes,
        Daily,
        Monthly,
        Expirys
    }

    /// <summary>
    /// How a click on a quote places an order: through the ticket, or straight away on a single or
    /// a double click. The quote views' adapter spells the direct modes both and dblclik.
    /// </summary>
    public enum OrderMode
    {
        Interactive,
        SingleClick,
        DoubleClick,
        both = SingleClick,
        dblclik = DoubleClick
    }

    /// <summary>
    /// Side of an order placed from a quote.
    /// </summary>
    public enum Side
    {
        Buy,
        Sell,
        OpenBuy,
        OpenSell
    }

    /// <summary>
    /// Index of the list item a combo shows after binding (PTListItem.SetControl).
    /// </summary>
    public enum PTListItemPresent
    {
        isDisplayedItem
    }
}
