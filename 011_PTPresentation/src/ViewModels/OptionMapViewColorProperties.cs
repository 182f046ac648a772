/*
 * Defines the color keys for an option map view: background gradient, grid, header rows and cells,
 * rows, cells, check boxes and the order status border. Ten alias names follow, and each takes the
 * value of an earlier key, so no alias adds a new value. The aliases also keep their target's
 * value if that key moves. A reorder of the first block therefore carries each alias along with
 * its target.
 */
namespace PTPresentation.ViewModels
{
    public enum OptionMapViewColorProperties
    {
        /// <summary>
        /// Implicit values run from MapBackgroundTopGradientColor as 0 to OrderStatusBorderColor as
        /// 26.
        /// </summary>
        MapBackgroundTopGradientColor,
        MapBackgroundBottomGradientColor,
        GridForegroundColor,
        GridBackgroundColor,
        GridColumnBackgroundColor,
        GridCellHeaderForegroundColor,
        GridCellHeader2ForegroundColor,
        HeaderRowForegroundColor,
        HeaderRowBackgroundColor,
        HeaderCellForegroundColor,
        HeaderCellBackgroundColor,
        RowForegroundColor,
        RowBackgroundColor,
        RowBorderColor,
        CellForegroundColor,
        CellBackgroundColor,
        CellMainTextColor,
        ProductTextForegroundColor,
        OpenPositionsCheckBoxForegroundColor,
        OpenPositionsCheckBoxBackgroundColor,
        PendingOrdersCheckBoxForegroundColor,
        PendingOrdersCheckBoxBackgroundColor,
        AxesCheckBoxForegroundColor,
        AxesCheckBoxBackgroundColor,
        UseMidpointCheckBoxForegroundColor,
        UseMidpointCheckBoxBackgroundColor,
        OrderStatusBorderColor,
        // The names the program's style adapter uses for the same keys.
        BackgroundBottomGradientColor = MapBackgroundBottomGradientColor,
        /// <summary>
        /// BackgroundTopGradientColor and MapBackgroundTopGradientColor are both 0 and compare
        /// equal, so a switch cannot list both as separate cases.
        /// </summary>
        BackgroundTopGradientColor = MapBackgroundTopGradientColor,
        CellMidTextForegroundColor = CellMainTextColor,
        ExpiryHeaderCellBackgroundColor = HeaderCellBackgroundColor,
        ExpiryHeaderCellForegroundColor = HeaderCellForegroundColor,
        ExpiryHeaderRowBackgroundColor = HeaderRowBackgroundColor,
        ExpiryHeaderRowForegroundColor = HeaderRowForegroundColor,
        /// <summary>
        /// GridDaysTillExpiryForegroundColor equals GridCellHeaderForegroundColor (5), and
        /// GridExpiryDateForegroundColor equals GridCellHeader2ForegroundColor (6).
        /// </summary>
        GridDaysTillExpiryForegroundColor = GridCellHeaderForegroundColor,
        GridExpiryDateForegroundColor = GridCellHeader2ForegroundColor,
        OrderStatusCellBorderColor = OrderStatusBorderColor
    }
}
