/*
 * Translates position order codes into order type and time-in-force enum values, and into
 * localized display labels. Codes include MARKET, STPGTC and LMTEOD. Every method that takes text
 * trims and upper-cases it before matching it against the constants in the nested text class. The
 * text-based display method sends most codes through the parser and then through the enum-based
 * display method, so a code needs a parser case to get a label there. Labels come from
 * MainReferences.Strings by key. Unknown input gives an empty string in the display methods but an
 * exception in the parser.
 */
using System;
using BridgeTraderInterfaces;

namespace Models
{
    public class PTPosition
    {
        /// <summary>
        /// These are upper-case codes matched by the switches below. The parser shows that the STP,
        /// LMT and EXR prefixes map to stop, limit and exercise orders. It also shows that the GTC,
        /// EOD, GTW and MKT suffixes map to time-in-force values.
        /// </summary>
        public class PTPositionText
        {
            public const string market = "MARKET";
            public const string expired = "EXPIRED";
            /// <summary>
            /// MARGIN is matched only by the position type method; the parser has no case for it
            /// and throws.
            /// </summary>
            public const string margin = "MARGIN";
            /// <summary>
            /// MGNCALL and BARRIER parse as market orders, but the text-based display method gives
            /// each its own label before parsing.
            /// </summary>
            public const string marginCall = "MGNCALL";
            public const string barrierHit = "BARRIER";
            public const string stopGoodUntilCancel = "STPGTC";
            public const string stopEndOfDay = "STPEOD";
            public const string stopGoodToWeek = "STPGTW";
            public const string limitGoodUntilCancel = "LMTGTC";
            public const string limitEndOfDay = "LMTEOD";
            public const string limitGoodUntilWeek = "LMTGTW";
            public const string excerciseGoodUntilCancel = "EXRGTC";
            public const string excerciseMarket = "EXRMKT";
            public const string excerciseEndOfDay = "EXREOD";
            public const string excerciseGoodUntilWeek = "EXRGTW";
        }

        /// <summary>
        /// Convert a positions's order type and time in force display to enumeration values.
        /// </summary>
        /// <param name="orderTypeTimeInForceText">Position type text string</param>
        /// <param name="orderType">Order type</param>
        /// <param name="timeInForce">Time in force</param>
        public static void GetOrderTypeAndTimeInForceFromString(string orderTypeTimeInForceText, out BridgeTraderOrderType orderType, out BridgeTraderTimeInForce timeInForce)
        {
            // Matching ignores surrounding spaces and letter case, so " stpeod " gives STOP with
            // END_OF_DAY; a null text throws on Trim before any case is tried.
            switch (orderTypeTimeInForceText.Trim().ToUpper())
            {
                // These four codes all become a market order with market time in force, so the
                // enum pair alone cannot tell an expired position from a margin call or a barrier
                // hit.
                case PTPositionText.market:
                case PTPositionText.expired:
                case PTPositionText.marginCall:
                case PTPositionText.barrierHit:
                    orderType = BridgeTraderOrderType.MARKET;
                    timeInForce = BridgeTraderTimeInForce.MARKET;
                    break;
                case PTPositionText.stopGoodUntilCancel:
                    orderType = BridgeTraderOrderType.STOP;
                    timeInForce = BridgeTraderTimeInForce.GOOD_UNTIL_CANCEL;
                    break;
                case PTPositionText.stopEndOfDay:
                    orderType = BridgeTraderOrderType.STOP;
                    timeInForce = BridgeTraderTimeInForce.END_OF_DAY;
                    break;
                case PTPositionText.stopGoodToWeek:
                    orderType = BridgeTraderOrderType.STOP;
                    timeInForce = BridgeTraderTimeInForce.GOOD_UNTIL_WEEK;
                    break;
                case PTPositionText.limitGoodUntilCancel:
                    orderType = BridgeTraderOrderType.LIMIT;
                    timeInForce = BridgeTraderTimeInForce.GOOD_UNTIL_CANCEL;
                    break;
                case PTPositionText.limitEndOfDay:
                    orderType = BridgeTraderOrderType.LIMIT;
                    timeInForce = BridgeTraderTimeInForce.END_OF_DAY;
                    break;
                case PTPositionText.limitGoodUntilWeek:
                    orderType = BridgeTraderOrderType.LIMIT;
                    timeInForce = BridgeTraderTimeInForce.GOOD_UNTIL_WEEK;
                    break;
                // Exercise is the only order type with a market time in force besides plain market
                // orders, through the EXRMKT code.
                case PTPositionText.excerciseGoodUntilCancel:
                    orderType = BridgeTraderOrderType.EXERCISE;
                    timeInForce = BridgeTraderTimeInForce.GOOD_UNTIL_CANCEL;
                    break;
                case PTPositionText.excerciseMarket:
                    orderType = BridgeTraderOrderType.EXERCISE;
                    timeInForce = BridgeTraderTimeInForce.MARKET;
                    break;
                case PTPositionText.excerciseEndOfDay:
                    orderType = BridgeTraderOrderType.EXERCISE;
                    timeInForce = BridgeTraderTimeInForce.END_OF_DAY;
                    break;
                case PTPositionText.excerciseGoodUntilWeek:
                    orderType = BridgeTraderOrderType.EXERCISE;
                    timeInForce = BridgeTraderTimeInForce.GOOD_UNTIL_WEEK;
                    break;
                // Any other text, including MARGIN, throws a general Exception; callers must pass
                // a known code or catch it.
                default:
                    orderType = BridgeTraderOrderType.MARKET;
                    timeInForce = BridgeTraderTimeInForce.MARKET;
                    throw new Exception("Invalid order text string.");
            }
        }

        /// <summary>
        /// Gets the text for the position's probable order type..
        /// </summary>
        /// <param name="positionTypeText">The position type.</param>
        /// <returns></returns>
        public static string GetPositionTypeLocalizedDisplayText(string positionTypeText)
        {
            // Gives a broad category label: the three stop codes share one label, as do the three
            // limit codes and the four exercise codes.
            switch (positionTypeText.Trim().ToUpper())
            {
                case PTPositionText.market:
                    return MainReferences.Strings.GetValue("lbl.order.market");
                case PTPositionText.expired:
                    return MainReferences.Strings.GetValue("lbl.order.expired");
                // MARGIN has a label here, while MGNCALL and BARRIER have no case and fall to the
                // default.
                case PTPositionText.margin:
                    return MainReferences.Strings.GetValue("lbl.order.margin");
                case PTPositionText.stopGoodUntilCancel:
                case PTPositionText.stopEndOfDay:
                case PTPositionText.stopGoodToWeek:
                    return MainReferences.Strings.GetValue("lbl.order.stop");
                case PTPositionText.limitGoodUntilCancel:
                case PTPositionText.limitEndOfDay:
                case PTPositionText.limitGoodUntilWeek:
                    return MainReferences.Strings.GetValue("lbl.order.limit");
                case PTPositionText.excerciseMarket:
                case PTPositionText.excerciseGoodUntilCancel:
                case PTPositionText.excerciseEndOfDay:
                case PTPositionText.excerciseGoodUntilWeek:
                    return MainReferences.Strings.GetValue("lbl.order.excercise");
                // Unrecognized text returns an empty string rather than throwing, unlike the
                // parser.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Gets the text for the position's order type and time in force.
        /// </summary>
        /// <param name="orderTypeTimeInForceText">The order type and time in force.</param>
        /// <returns></returns>
        public static string GetOrderTypeTimeInForceLocalizedDisplayText(string orderTypeTimeInForceText)
        {
            // Three codes that collapse to the same market pair in the parser are caught first so
            // each keeps its own label.
            switch (orderTypeTimeInForceText.Trim().ToUpper())
            {
                case PTPositionText.expired:
                    return MainReferences.Strings.GetValue("lbl.expired.titlecase");
                case PTPositionText.marginCall:
                    return MainReferences.Strings.GetValue("lbl.order.margincall");
                case PTPositionText.barrierHit:
                    return MainReferences.Strings.GetValue("lbl.order.barrierhit");
                // Any other text is parsed and the enum pair looked up: MARKET gives the market
                // label, STPGTW gives the stop good-to-week label, and MARGIN or an unknown code
                // throws from the parser.
                default:
                    BridgeTraderOrderType orderType;
                    BridgeTraderTimeInForce timeInForce;
                    GetOrderTypeAndTimeInForceFromString(orderTypeTimeInForceText.Trim().ToUpper(), out orderType, out timeInForce);
                    return GetOrderTypeTimeInForceLocalizedDisplayText(orderType, timeInForce);
            }
        }

        /// <summary>
        /// Gets the text for the position's order type and time in force.
        /// </summary>
        /// <param name="orderType">Order type.</param>
        /// <param name="timeInForce">Time in force.</param>
        /// <returns></returns>
        public static string GetOrderTypeTimeInForceLocalizedDisplayText(BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce)
        {
            // Picks the label by order type first, then by time in force; a market order gets one
            // label whatever its time in force.
            switch (orderType)
            {
                case BridgeTraderOrderType.MARKET:
                    return MainReferences.Strings.GetValue("lbl.order.market");
                case BridgeTraderOrderType.STOP:
                    // Stop orders have labels only for good-until-cancel, end-of-day and
                    // good-until-week, so STOP with MARKET returns an empty string.
                    switch (timeInForce)
                    {
                        case BridgeTraderTimeInForce.GOOD_UNTIL_CANCEL:
                            return MainReferences.Strings.GetValue("lbl.order.stop.good.until.cancel");
                        case BridgeTraderTimeInForce.END_OF_DAY:
                            return MainReferences.Strings.GetValue("lbl.order.stop.end.of.day");
                        case BridgeTraderTimeInForce.GOOD_UNTIL_WEEK:
                            return MainReferences.Strings.GetValue("lbl.order.stop.good.to.week");
                        default:
                            return string.Empty;
                    }
                case BridgeTraderOrderType.LIMIT:
                    // Limit orders follow the same three time-in-force cases as stop orders, and
                    // anything else returns an empty string.
                    switch (timeInForce)
                    {
                        case BridgeTraderTimeInForce.GOOD_UNTIL_CANCEL:
                            return MainReferences.Strings.GetValue("lbl.order.limit.good.until.cancel");
                        case BridgeTraderTimeInForce.END_OF_DAY:
                            return MainReferences.Strings.GetValue("lbl.order.limit.end.of.day");
                        case BridgeTraderTimeInForce.GOOD_UNTIL_WEEK:
                            return MainReferences.Strings.GetValue("lbl.order.limit.good.until.week");
                        default:
                            return string.Empty;
                    }
                case BridgeTraderOrderType.EXERCISE:
                    // Exercise orders also accept market time in force, which matches the EXRMKT
                    // code.
                    switch (timeInForce)
                    {
                        case BridgeTraderTimeInForce.MARKET:
                            return MainReferences.Strings.GetValue("lbl.order.excercise.market");
                        case BridgeTraderTimeInForce.GOOD_UNTIL_CANCEL:
                            return MainReferences.Strings.GetValue("lbl.order.excercise.good.until.cancel");
                        case BridgeTraderTimeInForce.END_OF_DAY:
                            return MainReferences.Strings.GetValue("lbl.order.excercise.end.of.day");
                        case BridgeTraderTimeInForce.GOOD_UNTIL_WEEK:
                            return MainReferences.Strings.GetValue("lbl.order.excercise.good.until.week");
                        default:
                            return string.Empty;
                    }
                // An order type other than market, stop, limit or exercise returns an empty
                // string.
                default:
                    return string.Empty;
            }
        }
    }
}
