namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colour keys for order tickets. Open and close tickets have separate background gradients.
    /// </summary>
    public enum TicketColorProperties
    {
        /// <summary>Background color gradient start for tickets that open a position</summary>
        OpenTicketViewBackgroundTopGradientColor,
        /// <summary>Background color gradient end for tickets that opne a position</summary>
        OpenTicketViewBackgroundBottomGradientColor,
        /// <summary>Background color gradient start for tickets that close a position</summary>
        CloseTicketViewBackgroundTopGradientColor,
        /// <summary>Background color gradient end for tickets that close a position</summary>
        CloseTicketViewBackgroundBottomGradientColor,
        /// <summary>Background color for the cost/summary tab</summary>
        CostSummaryPanelBackgroundColor,
        /// <summary>Border color for the cost/summary tab</summary>
        CostSummaryPanelBorderColor,
        /// <summary>Color of the main labels in the ticket</summary>
        MainLabelTextColor,
        /// <summary>Color of the leg analytics labels in the ticket</summary>
        LegAnalyticsTextColor,
        /// <summary>Control background color (eg textboxes)</summary>
        ControlBackgroundColor,
        /// <summary>Border color for when labels are performing the data displaying role</summary>
        DataDisplayBorder,
        /// <summary>Background color gradient start for when labels are performing the data displaying role</summary>
        DataDisplayBackgroundTopGradientColor,
        /// <summary>Background color gradient end for when labels are performing the data displaying role</summary>
        DataDisplayBackgroundBottomGradientColor,
        /// <summary>Text color for when labels are performing the data displaying role</summary>
        DataDisplayTextColor,
        /// <summary>
        /// Border colour for group boxes in the ticket.
        /// </summary>
        GroupBoxBorder,
        /// <summary>Border color for controls that are the rounded square ones eg ShowMru </summary>
        OuterControlBorder,
        /// <summary>Border color for the tabs' panels</summary>
        TabPanelBorder,
        /// <summary>Border color for the tabs' items</summary>
        TabItemBorder,
        /// <summary>Background color gradient start for selected tabs</summary>
        TabSelectedBackgroundTopGradientColor,
        /// <summary>Background color gradient end for selected tabs</summary>
        TabSelectedBackgroundBottomGradientColor,
        /// <summary>Background color gradient start for unselected tabs</summary>
        TabUnselectedBackgroundTopGradientColor,
        /// <summary>Background color gradient end for unselected tabs</summary>
        TabUnselectedBackgroundBottomGradientColor,
        /// <summary>Background color gradient start for the contingent order header</summary>
        ContingentHeaderTopGradientColor,
        /// <summary>Background color gradient end for the contingent order header</summary>
        ContingentHeaderBottomGradientColor,
        /// <summary>
        /// Border colour for the account panel in the ticket.
        /// </summary>
        AccountPanelBorder,
        /// <summary>
        /// Border colour for the indicative depth button.
        /// </summary>
        IndicativeDepthButtonBorder,
        /// <summary>
        /// Background and data colours for the order confirmation.
        /// </summary>
        OrderConfirmationBackground,
        OrderConfirmationDataBorder,
        OrderConfirmationDataBackground,
        // The names the program's style adapter uses for the same keys.
        BottomAccountPanelBackgroundColor = AccountPanelBorder,
        BottomContingentOrderBarBottomColor = ContingentHeaderBottomGradientColor,
        BottomContingentOrderBarTopColor = ContingentHeaderTopGradientColor,
        BottomIndicativeOrderDepthBarColor = IndicativeDepthButtonBorder,
        CloseTicketBottomGradientColor = CloseTicketViewBackgroundBottomGradientColor,
        CloseTicketTopGradientColor = CloseTicketViewBackgroundTopGradientColor,
        GroupBoxBackgroundColor = GroupBoxBorder,
        LegAnalyticsForegroundColor = LegAnalyticsTextColor,
        LegControlBackgroundColor = ControlBackgroundColor,
        LegDataDisplayBorderColor = DataDisplayBorder,
        LegDataDisplayBottomBackgroundColor = DataDisplayBackgroundBottomGradientColor,
        LegDataDisplayForegroundColor = DataDisplayTextColor,
        LegDataDisplayTopBackgroundColor = DataDisplayBackgroundTopGradientColor,
        MainLabelForegroundColor = MainLabelTextColor,
        OpenTicketBottomGradientColor = OpenTicketViewBackgroundBottomGradientColor,
        OpenTicketTopGradientColor = OpenTicketViewBackgroundTopGradientColor,
        OrderConfirmationDataBorderBackgroundColor = OrderConfirmationDataBorder,
        OrderConfirmationDataListBackgroundColor = OrderConfirmationDataBackground,
        OrderConfirmationOuterBorderBackgroundColor = OrderConfirmationBackground,
        OuterBorderBackgroundColor = OuterControlBorder,
        TabItemBorderColor = TabItemBorder,
        TabPanelBackgroundColor = TabPanelBorder,
        TabSelectedBackgroundBottomColor = TabSelectedBackgroundBottomGradientColor,
        TabSelectedBackgroundTopColor = TabSelectedBackgroundTopGradientColor,
        TabUnselectedBackgroundBottomColor = TabUnselectedBackgroundBottomGradientColor,
        TabUnselectedBackgroundTopColor = TabUnselectedBackgroundTopGradientColor
    }
}
