Imports System.Globalization
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports EvtaTro.ProTrader.Model.Interfaces
Imports PTJabber.Entities
Imports PTModels.FormControls
Imports PTModels.QuoteView
Imports PTPresentation.ViewModels
Imports ProTrader.Base
Imports ProTrader.Forms
Imports ProTrader.Main
Imports ProTrader.config
Imports ProTrader.Models
Imports ProTrader.Models.Application
Imports ProTrader.Strings.PTStrings
Imports FxBPrices.fxblib
Imports ProTrader.workspace

Namespace Utilities
''' <summary>
''' The style setters of the presentation adapters: they copy the workspace styles into the
''' presentation's style singletons.
''' </summary>
Partial Module PTPresentationAdapters

#Region "Style Interfaces Setter"

#Region "Option Quote Style"

   ''' <summary>
   ''' The style setters only read from styles despite ByRef. Font setters transfer family and
   ''' foreground only; size and style are not applied here.
   ''' </summary>
   Public Sub SetOptionQuoteStyle(ByRef styles As PTWorkspaceStyles)

      OptionQuoteStyle.Instance.RepeatButtonIconFilePath = Main.config.imageFileName(Main.config.optionQuoteRepeatButtonIcon, True)

      Dim xmlColor As PTXmlColor
      xmlColor = styles.cashCntrl.gridBorderColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.GridBorderColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.optionAboveTheMoneyBackground
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.ItmBackgroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.optionBelowTheMoneyBackground
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.OtmBackgroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.cashCntrl.optionInvalidBidAskForeground
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.InvalidBidAskForegroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.optionBackgroundColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.FxoBackgroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.cashCntrl.repeatButtonPressedTopGradientColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.RepeatButtonPressedTopGradientColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.repeatButtonPressedBottomGradientColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.RepeatButtonPressedBottomGradientColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.repeatButtonHoverTopGradientColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.RepeatButtonHoverTopGradientColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.repeatButtonHoverBottomGradientColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.RepeatButtonHoverBottomGradientColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.cashCntrl.repeatButtonPressedBorderColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.RepeatButtonPressedBorderColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.repeatButtonHoverBorderColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.RepeatButtonHoverBorderColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.bidAskHyperlinkHoverColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.BidAskHyperlinkHoverForegroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.cashCntrl.cashQuoteItemBackground
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.CashQuoteViewItemBackgroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.quoteHeaderBackground
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.QuoteHeaderBackgroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.quoteBorderColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.QuoteViewItemBorderColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.quoteSelectedBorderColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.QuoteViewItemSelectedBorderColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.quoteSpreadBorderColor
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.SpreadBorderColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.quoteSpreadBackground
      OptionQuoteStyle.Instance.SetPropertyColor(OptionQuoteViewColorProperties.SpreadBackgroundColor,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))


      ' Only the font family and foreground colour of each font reach the option quote style.
      Dim xmlFont As PTXmlFont
      xmlFont = styles.cashCntrl.mainHeaderFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.MainHeaderFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.bidAskHeaderFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.BidAskHeaderFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.optionBelowTheMoneyFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.OtmFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.optionAboveTheMoneyFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.ItmFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.strikeFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.StrikeFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.quoteTitleFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.QuoteTitleFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.quoteSpreadFont
      OptionQuoteStyle.Instance.SetPropertyFont(OptionQuoteViewFontProperties.QuoteSpreadFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))

   End Sub

#End Region

#Region "Quote View Style"

   Public Sub SetQuoteViewStyle(ByRef styles As PTWorkspaceStyles)

      Dim xmlColor As PTXmlColor
      xmlColor = styles.quoteView.quoteViewBackgroundColor
      QuoteViewStyle.Instance.SetPropertyColor(QuoteViewColorProperties.BackgroundColor,
                                               PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.quoteView.instrumentFinderBackgroundColor
      QuoteViewStyle.Instance.SetPropertyColor(QuoteViewColorProperties.FinderBackgroundColor,
                                               PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.quoteView.expanderBackgroundColor
      QuoteViewStyle.Instance.SetPropertyColor(QuoteViewColorProperties.ExpanderBackgroundColor,
                                               PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.quoteView.instrumentBackgroundColor
      QuoteViewStyle.Instance.SetPropertyColor(QuoteViewColorProperties.ItemBackgroundColor,
                                               PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.quoteView.overlayGlowColor
      QuoteViewStyle.Instance.SetPropertyColor(QuoteViewColorProperties.OverlayGlowColor,
                                               PTPresentationStyleMapper.GetColor(xmlColor))

      Dim xmlFont As PTXmlFont
      xmlFont = styles.quoteView.instrumentLabelFont
      QuoteViewStyle.Instance.SetPropertyFont(QuoteViewFontProperties.LabelFont,
                                              PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                              PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.quoteView.instrumentItemFont
      QuoteViewStyle.Instance.SetPropertyFont(QuoteViewFontProperties.ItemFont,
                                              PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                              PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.quoteView.overlayTextFont
      QuoteViewStyle.Instance.SetPropertyFont(QuoteViewFontProperties.SpreadItemFont,
                                              PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                              PTPresentationStyleMapper.GetColor(xmlFont.foreColor))

   End Sub

#End Region

#Region "Quote Button Style"

   Public Sub SetQuoteBottonStyle(ByRef styles As PTWorkspaceStyles)
      Dim xmlColor As PTXmlColor
      xmlColor = styles.cashCntrl.backColorQuoteButtonTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.QuoteTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.QuoteBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.cashCntrl.backColorBidOfferButtonTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.BidAskTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorBidOfferButtonBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.BidAskBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonShowTicketTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.ShowTicketTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonShowTicketBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.ShowTicketBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonDblClickTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.DoubleClickTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonDblClickBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.DoubleClickBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonClickTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.ClickTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonClickBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.ClickBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonHoverTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.HoverTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonHoverBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.HoverBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))

      xmlColor = styles.priceChange.foreColorPriceIncreased
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.ForegroundIncrease,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.priceChange.foreColorPriceDecreased
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.ForegroundDecrease,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonRfsTop
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.RfsButtonTopGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.backColorQuoteButtonRfsBottom
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.RfsButtonBottomGradient,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.foreColorRfsText
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.RfsButtonText,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.foreColorPayMainText
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.BuyText,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.cashCntrl.foreColorReceiveMainText
      QuoteButtonStyle.Instance.SetPropertyColor(QuoteButtonColorProperties.SellText,
                                                 PTPresentationStyleMapper.GetColor(xmlColor))
      ' CUInt raises an OverflowException for a negative duration.
      QuoteButtonStyle.Instance.SetFlashDuration(CUInt(styles.priceChange.colorSwapDuration))
      ' Any flash mode other than Off and Background, including values added later, animates the
      ' foreground.
      Select Case styles.priceChange.flashMode
         Case PTPriceChangeStyle.FlashModes.Off
            QuoteButtonStyle.Instance.FlashMode = QuoteButtonStyle.FlashModes.Off
         Case PTPriceChangeStyle.FlashModes.Background
            QuoteButtonStyle.Instance.FlashMode = QuoteButtonStyle.FlashModes.AnimateBackground
         Case Else
            QuoteButtonStyle.Instance.FlashMode = QuoteButtonStyle.FlashModes.AnimateForeground
      End Select

      Dim xmlFont As PTXmlFont
      xmlFont = styles.cashCntrl.quoteButtonHeaderFont
      QuoteButtonStyle.Instance.SetPropertyFont(QuoteButtonFontProperties.HeaderFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.cashCntrl.quoteButtonFont
      QuoteButtonStyle.Instance.SetPropertyFont(QuoteButtonFontProperties.PriceFont,
                                                PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                                PTPresentationStyleMapper.GetColor(xmlFont.foreColor))

   End Sub

#End Region

#Region "Order Form Style"

   Public Sub SetOrderFormStyle(ByRef styles As PTWorkspaceStyles)

      Dim xmlFont As PTXmlFont
      xmlFont = styles.orderForm.fontLabel
      ' The label foreground is read from fontLabel here and applied together with the label font
      ' at the end.
      Dim foreColor As PTXmlColor = xmlFont.foreColor

      Dim xmlColor As PTXmlColor
      xmlColor = styles.orderForm.backColorOpenTicketTopGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.OpenTicketTopGradientColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorOpenTicketBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.OpenTicketBottomGradientColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorCloseTicketTopGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.CloseTicketTopGradientColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorCloseTicketBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.CloseTicketBottomGradientColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.costSummaryPanelBackgroundColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.CostSummaryPanelBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.costSummaryPanelBorderColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.CostSummaryPanelBorderColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.foreColorMainLabelText
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.MainLabelForegroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.foreColorLegAnalyticsText
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.LegAnalyticsForegroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorOrderControls
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.LegControlBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorDataDisplayBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.LegDataDisplayBorderColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorDataDisplayTopGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.LegDataDisplayTopBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorDataDisplayBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.LegDataDisplayBottomBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.foreColorDataDisplayText
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.LegDataDisplayForegroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorGroupBoxBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.GroupBoxBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorOuterBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.OuterBorderBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabPanelBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabPanelBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabItemBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabItemBorderColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabSelectedTopGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabSelectedBackgroundTopColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabSelectedBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabSelectedBackgroundBottomColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabUnselectedTopGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabUnselectedBackgroundTopColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabUnselectedBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabUnselectedBackgroundBottomColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorTabUnselectedBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.TabUnselectedBackgroundBottomColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.contingentHeaderTopGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.BottomContingentOrderBarTopColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.contingentHeaderBottomGradientColor
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.BottomContingentOrderBarBottomColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorAccountPanelBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.BottomAccountPanelBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorIndicativeDepthButtonBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.BottomIndicativeOrderDepthBarColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorOrderConfirmation
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.OrderConfirmationOuterBorderBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorOrderConfirmationDataBorder
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.OrderConfirmationDataBorderBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.orderForm.backColorOrderConfirmationDataList
      TicketViewStyle.Instance.SetPropertyColor(TicketColorProperties.OrderConfirmationDataListBackgroundColor,
                                                PTPresentationStyleMapper.GetColor(xmlColor))

      ' The label font is the only font in these setters whose size, style and weight are all
      ' applied.
      TicketViewStyle.Instance.LabelFontFamily = PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily)
      TicketViewStyle.Instance.LabelFontSize = xmlFont.size
      TicketViewStyle.Instance.LabelFontStyle = PTPresentationStyleMapper.GetFontStyle(xmlFont.style)
      TicketViewStyle.Instance.LabelFontWeight = PTPresentationStyleMapper.GetFontWeight(xmlFont.style)
      TicketViewStyle.Instance.LabelForeground = PTPresentationStyleMapper.GetBrush(foreColor)
      TicketViewStyle.Instance.LabelForegroundColor = PTPresentationStyleMapper.GetColor(foreColor)
      TicketViewStyle.Instance.ShowDottedLine = styles.orderForm.showDottedLine
      TicketViewStyle.Instance.ShowCommission = styles.orderForm.showCommission
      TicketViewStyle.Instance.ShowMarginImplication = styles.orderForm.showTradingImplications
      TicketViewStyle.Instance.UsePipsStyleForSellBuyButtons = styles.orderForm.usePipsStyleForSellBuyButtons

   End Sub

#End Region

#Region "Option Map Style"

#Region "Set"

   ''' <summary>
   ''' Workspace and view names differ. gridCellHeader feeds days till expiry, gridCellHeader2 feeds
   ''' the expiry date, the header row and cell feed the expiry header, and cellMainText feeds the
   ''' cell mid text.
   ''' </summary>
   Public Sub SetOptionMapStyle(ByRef styles As PTWorkspaceStyles)

      Dim color1 As PTXmlColor = styles.optionMap.backgroundTopGradientColor
      Dim color2 As PTXmlColor = styles.optionMap.backgroundBottomGradientColor
      Dim color3 As PTXmlColor = styles.optionMap.gridForegroundColor
      Dim color4 As PTXmlColor = styles.optionMap.gridBackgroundColor
      Dim color5 As PTXmlColor = styles.optionMap.gridColumnBackgroundColor
      Dim color6 As PTXmlColor = styles.optionMap.gridCellHeaderForegroundColor
      Dim color7 As PTXmlColor = styles.optionMap.gridCellHeader2ForegroundColor
      Dim color8 As PTXmlColor = styles.optionMap.headerRowForegroundColor
      Dim color9 As PTXmlColor = styles.optionMap.headerRowBackgroundColor
      Dim color10 As PTXmlColor = styles.optionMap.headerCellForegroundColor
      Dim color11 As PTXmlColor = styles.optionMap.headerCellBackgroundColor
      Dim color12 As PTXmlColor = styles.optionMap.rowForegroundColor
      Dim color13 As PTXmlColor = styles.optionMap.rowBackgroundColor
      Dim color14 As PTXmlColor = styles.optionMap.rowBorderColor
      Dim color15 As PTXmlColor = styles.optionMap.cellForegroundColor
      Dim color16 As PTXmlColor = styles.optionMap.cellBackgroundColor
      Dim color17 As PTXmlColor = styles.optionMap.cellMainTextColor
      Dim color18 As PTXmlColor = styles.optionMap.productTextForegroundColor
      Dim color19 As PTXmlColor = styles.optionMap.openPositionsCheckBoxForegroundColor
      Dim color20 As PTXmlColor = styles.optionMap.openPositionsCheckBoxBackgroundColor
      Dim color21 As PTXmlColor = styles.optionMap.pendingOrdersCheckBoxForegroundColor
      Dim color22 As PTXmlColor = styles.optionMap.pendingOrdersCheckBoxBackgroundColor
      Dim color23 As PTXmlColor = styles.optionMap.axesCheckBoxForegroundColor
      Dim color24 As PTXmlColor = styles.optionMap.axesCheckBoxBackgroundColor
      Dim color25 As PTXmlColor = styles.optionMap.useMidpointCheckBoxForegroundColor
      Dim color26 As PTXmlColor = styles.optionMap.useMidpointCheckBoxBackgroundColor
      Dim color27 As PTXmlColor = styles.optionMap.orderStatusBorderColor
      Dim xmlFont As PTXmlFont = styles.optionMap.textBlock


      ' Option Map color
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.BackgroundTopGradientColor,
                                                   PTPresentationStyleMapper.GetColor(color1))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.BackgroundBottomGradientColor,
                                                   PTPresentationStyleMapper.GetColor(color2))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.GridForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color3))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.GridBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color4))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.GridColumnBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color5))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.GridDaysTillExpiryForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color6))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.GridExpiryDateForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color7))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.ExpiryHeaderRowForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color8))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.ExpiryHeaderRowBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color9))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.ExpiryHeaderCellForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color10))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.ExpiryHeaderCellBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color11))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.RowForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color12))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.RowBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color13))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.RowBorderColor,
                                                   PTPresentationStyleMapper.GetColor(color14))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.CellForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color15))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.CellBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color16))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.CellMidTextForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color17))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.ProductTextForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color18))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.OpenPositionsCheckBoxForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color19))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.OpenPositionsCheckBoxBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color20))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.PendingOrdersCheckBoxForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color21))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.PendingOrdersCheckBoxBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color22))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.AxesCheckBoxForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color23))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.AxesCheckBoxBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color24))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.UseMidpointCheckBoxForegroundColor,
                                                   PTPresentationStyleMapper.GetColor(color25))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.UseMidpointCheckBoxBackgroundColor,
                                                   PTPresentationStyleMapper.GetColor(color26))
      OptionMapViewStyle.Instance.SetPropertyColor(OptionMapViewColorProperties.OrderStatusCellBorderColor,
                                                   PTPresentationStyleMapper.GetColor(color27))

      ' Only the family and weight of the text block font are applied.
      OptionMapViewStyle.Instance.TextBlockFontFamily = PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily)
      OptionMapViewStyle.Instance.TextBlockFontWeight = PTPresentationStyleMapper.GetFontWeight(xmlFont.style)
   End Sub

#End Region

#Region "Calendar"

   Public Sub SetCalendarStyle(ByRef styles As PTWorkspaceStyles)

      ' The header date format string is passed through as configured.
      CalendarStyle.Instance.HeaderDateFormat = styles.calendar.headerDateFormat

      Dim xmlColor As PTXmlColor
      xmlColor = styles.calendar.bodyBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.BodyOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.bodyBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.BodyBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerTopInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderTopInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerTopMiddleInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderTopMiddleInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerBottomMiddleInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderBottomMiddleInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerBottomInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderBottomInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerTopBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderTopBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerTopMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderTopMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerBottomMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderBottomMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerBottomBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderBottomBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.headerBackgroundTextColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.HeaderBackgroundTextColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverTopOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverTopOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverTopMiddleOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverTopMiddleOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBottomMiddleOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBottomMiddleOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBottomOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBottomOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverTopInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverTopInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverTopMiddleInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverTopMiddleInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBottomMiddleInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBottomMiddleInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBottomInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBottomInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverTopBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverTopBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverTopMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverTopMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBottomMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBottomMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBottomBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBottomBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedTopOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedTopOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedTopMiddleOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedTopMiddleOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedBottomMiddleOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(
         CalendarColorProperties.NavigationButtonPressedBottomMiddleOuterBorderColor,
         PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedBottomOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedBottomOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedTopBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedTopBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedTopMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedTopMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedBottomMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedBottomMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedBottomBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedBottomBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonForegroundIconColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonForegroundIconColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonBackgroundIconColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonBackgroundIconColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverForegroundIconColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverForegroundIconColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonHoverBackgroundIconColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonHoverBackgroundIconColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedForegroundIconColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedForegroundIconColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.navigationButtonPressedBackgroundIconColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.NavigationButtonPressedBackgroundIconColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.daysOfWeekBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DaysOfWeekBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.daysOfWeekOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DaysOfWeekOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.daysOfWeekInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DaysOfWeekInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonPressedOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonPressedOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonPressedInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonPressedInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonPressedTopBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonPressedTopBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonPressedTopMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonPressedTopMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonPressedBottomMiddleBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonPressedBottomMiddleBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonPressedBottomBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonPressedBottomBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonHighlightedOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonHighlightedOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonHighlightedInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonHighlightedInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonHighlightedTopBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonHighlightedTopBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonHighlightedBottomBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonHighlightedBottomBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonSelectedOuterBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonSelectedOuterBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonSelectedInnerBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonSelectedInnerBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonSelectedTopBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonSelectedTopBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.dayButtonSelectedBottomBackgroundColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.DayButtonSelectedBottomBackgroundColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.calendar.todayBorderColor
      CalendarStyle.Instance.SetPropertyColor(CalendarColorProperties.TodayBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))

      Dim xmlFont As PTXmlFont
      xmlFont = styles.calendar.bodyFont
      CalendarStyle.Instance.SetPropertyFont(CalendarFontProperties.MainFont,
                                             PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                             PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.calendar.headerFont
      CalendarStyle.Instance.SetPropertyFont(CalendarFontProperties.HeaderFont,
                                             PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                             PTPresentationStyleMapper.GetColor(xmlFont.foreColor))
      xmlFont = styles.calendar.weekNameFont
      CalendarStyle.Instance.SetPropertyFont(CalendarFontProperties.DayFont,
                                             PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                             PTPresentationStyleMapper.GetColor(xmlFont.foreColor))

   End Sub

#End Region

#Region "Window"

   Public Sub SetWindowStyle(ByVal styles As PTWorkspaceStyles)

      Dim xmlColor As PTXmlColor
      xmlColor = styles.window.dropDownHighlightColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.DropDownHighlightColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.textBoxBackColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.FontTextBoxBackgroundColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.textBoxReadOnlyBackColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.FontTextBoxReadOnlyBackgroundColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarBackColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarBackgroundColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarBorderColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarBorderColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarDisabledBorderColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarDisabledBorderColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarThumbColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarThumbColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarThumbHoverColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarThumbHoverColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarThumbPressedColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarThumbPressedColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowHoverColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowHoverColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowPressedColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowPressedColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowDisabledColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowDisabledColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowBackColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowBackColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowHoverBackColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowHoverBackColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.window.scrollBarArrowPressedBackColor
      WindowStyle.Instance.SetPropertyColor(WindowColorProperties.ScrollBarArrowPressedBackColor,
                                            PTPresentationStyleMapper.GetColor(xmlColor))

      Dim xmlFont As PTXmlFont
      xmlFont = styles.window.textBoxFont
      WindowStyle.Instance.SetPropertyFont(WindowTextBoxFontProperties.DefaultTextBoxFont,
                                           PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                           PTPresentationStyleMapper.GetColor(xmlFont.foreColor))

   End Sub

#End Region

#Region "Main Form"

   Public Sub SetMainFormStyle(ByVal styles As PTWorkspaceStyles)

      Dim xmlColor As PTXmlColor
      xmlColor = styles.mainForm.contextMenuBorderColor
      MainFormStyle.Instance.SetPropertyColor(MainFormColorProperties.ContextMenuBorderColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.mainForm.contextMenuItemBackColor
      MainFormStyle.Instance.SetPropertyColor(MainFormColorProperties.ContextMenuItemBackColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.mainForm.contextMenuItemSelectedForeColor
      MainFormStyle.Instance.SetPropertyColor(MainFormColorProperties.ContextMenuItemSelectedForeColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))
      xmlColor = styles.mainForm.contextMenuItemSelectedBackColor
      MainFormStyle.Instance.SetPropertyColor(MainFormColorProperties.ContextMenuItemSelectedBackColor,
                                              PTPresentationStyleMapper.GetColor(xmlColor))

      Dim xmlFont As PTXmlFont
      xmlFont = styles.mainForm.contextMenuItemFont
      MainFormStyle.Instance.SetPropertyFont(MainFormFontProperties.ContextMenuItemFont,
                                             PTPresentationStyleMapper.GetFontFamily(xmlFont.fontFamily),
                                             PTPresentationStyleMapper.GetColor(xmlFont.foreColor))

   End Sub

#End Region

#End Region

#End Region

End Module
End Namespace
