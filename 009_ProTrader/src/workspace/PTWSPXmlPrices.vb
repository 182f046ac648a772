Option Strict On
Imports PTStrings
Imports PTPresentation.workspace
Imports PTPresentation.controls
Imports PTModels.workspace
Namespace workspace

    ''' <summary>
    ''' Settings group for the quote panels, option chain and quote buttons. Every member is a
    ''' public field, so a loaded settings object may leave any of them as Nothing. Initialize fills
    ''' in only those, and Reset restores all of them to the defaults.
    ''' </summary>
    Public Class PTCashCntrlStyle
        Implements IPTStyle

        ''' <summary>
        ''' The seven Arial fonts from here to fontSuperscript are the only fonts in this class that
        ''' Initialize and Reset build from a full System.Drawing.Font. That gives them a defined
        ''' size as well as a family. The sizes are in points, the unit that the Font(String,
        ''' Single) constructor uses.
        ''' </summary>
        Public fontTitle As PTXmlFont
        Public fontLabelBidAsk As PTXmlFont
        Public fontValueBidAsk As PTXmlFont
        ''' <summary>
        ''' Defaults to 20.25 points, the largest font in the class. That is about two and a half
        ''' times the 8.25 used by the bid/ask and high/low fonts, and fontSuperscript sits between
        ''' them at 14.25.
        ''' </summary>
        Public fontPipts As PTXmlFont
        Public fontLabelHighLow As PTXmlFont
        Public fontValueHighLow As PTXmlFont
        ''' <summary>
        ''' Neither Initialize nor Reset gives this font a foreColor. Its colour is whatever the
        ''' loaded settings or a new PTXmlFont hold, and it may be Nothing.
        ''' </summary>
        Public fontSuperscript As PTXmlFont

        ''' <summary>
        ''' These three option fonts and the six fonts from mainHeaderFont onward get only a family
        ''' name and a foreColor from Initialize and Reset. Their size and style come from the
        ''' loaded settings or from a new PTXmlFont.
        ''' </summary>
        Public optionBelowTheMoneyFont As PTXmlFont
        Public optionAboveTheMoneyFont As PTXmlFont
        ''' <summary>
        ''' Tahoma is the family for this font and for quoteButtonFont. Every other family-only font
        ''' in the class defaults to Microsoft Sans Serif.
        ''' </summary>
        Public strikeFont As PTXmlFont

        Public mainHeaderFont As PTXmlFont
        Public bidAskHeaderFont As PTXmlFont
        Public quoteTitleFont As PTXmlFont
        Public quoteButtonHeaderFont As PTXmlFont
        Public quoteButtonFont As PTXmlFont
        ''' <summary>
        ''' This is the only font whose default foreColor is White rather than Black. It pairs with
        ''' a Black quoteSpreadBackground and a White quoteSpreadBorderColor.
        ''' </summary>
        Public quoteSpreadFont As PTXmlFont

        ''' <summary>
        ''' Defaults to White. Initialize and Reset set it from a named System.Drawing colour, not
        ''' from four byte values.
        ''' </summary>
        Public backColorTitle As PTXmlColor
        Public backColorLabelBidAsk As PTXmlColor

#Region "Action buttons color"

        ''' <summary>
        ''' Each Top/Bottom pair holds the two ends of one button state. The quote pair and the
        ''' bid/offer pair start with the same four byte values, but each field gets its own
        ''' PTXmlColor. Editing one pair leaves the other unchanged.
        ''' </summary>
        Public backColorQuoteButtonTop As PTXmlColor
        Public backColorQuoteButtonBottom As PTXmlColor

        Public backColorBidOfferButtonTop As PTXmlColor
        Public backColorBidOfferButtonBottom As PTXmlColor

        ''' <summary>
        ''' The show-ticket, double-click and click states all default their Top colour to White.
        ''' They differ only in the four bytes given to their Bottom colour.
        ''' </summary>
        Public backColorQuoteButtonShowTicketTop As PTXmlColor
        Public backColorQuoteButtonShowTicketBottom As PTXmlColor

        Public backColorQuoteButtonDblClickTop As PTXmlColor
        Public backColorQuoteButtonDblClickBottom As PTXmlColor


        Public backColorQuoteButtonClickTop As PTXmlColor
        Public backColorQuoteButtonClickBottom As PTXmlColor

        ''' <summary>
        ''' Both hover ends default to the same bytes, 255, 190, 230, 253. Unless a settings file
        ''' changes one of them, the Top and Bottom of this state match.
        ''' </summary>
        Public backColorQuoteButtonHoverTop As PTXmlColor
        Public backColorQuoteButtonHoverBottom As PTXmlColor

#End Region
#Region "Price Box Iternal color"

        'Bid Ask border color black,gray, etc
        Public backColorPips2 As PTXmlColor
        ''' <summary>
        ''' Defaults to the same four bytes as quoteHeaderBackground, 255, 221, 221, 221. The two
        ''' are still separate objects.
        ''' </summary>
        Public backColorLabelHighLow As PTXmlColor
        Public backColorValueHighColor As PTXmlColor
        ''' <summary>
        ''' Defaults to 255, 100, 255, 139. It is set in Initialize and Reset alongside
        ''' gridBorderColor, which defaults to Gray.
        ''' </summary>
        Public highlightColor As PTXmlColor
        Public gridBorderColor As PTXmlColor

#End Region
        ''' <summary>
        ''' The above-the-money background defaults to White. The below-the-money background uses
        ''' four bytes, 255, 250, 241, 167.
        ''' </summary>
        Public optionAboveTheMoneyBackground As PTXmlColor
        Public optionBelowTheMoneyBackground As PTXmlColor
        ''' <summary>
        ''' Reset writes this colour after all the fonts, not next to the other option colours. Each
        ''' SetFrom targets a separate object, so the position does not change the result.
        ''' </summary>
        Public optionInvalidBidAskForeground As PTXmlColor
        Public optionBackgroundColor As PTXmlColor

        ''' <summary>
        ''' The pressed state defaults from DarkOrange at the top to Orange at the bottom. The hover
        ''' state defaults from White to Orange, and both border colours default to Black.
        ''' </summary>
        Public repeatButtonPressedTopGradientColor As PTXmlColor
        Public repeatButtonPressedBottomGradientColor As PTXmlColor
        Public repeatButtonHoverTopGradientColor As PTXmlColor
        Public repeatButtonHoverBottomGradientColor As PTXmlColor
        Public repeatButtonPressedBorderColor As PTXmlColor
        Public repeatButtonHoverBorderColor As PTXmlColor

        ''' <summary>
        ''' Defaults to DarkRed, the same default as foreColorPayMainText. The two are set
        ''' independently.
        ''' </summary>
        Public bidAskHyperlinkHoverColor As PTXmlColor
        Public cashQuoteItemBackground As PTXmlColor
        Public quoteHeaderBackground As PTXmlColor
        Public quoteBorderColor As PTXmlColor
        ''' <summary>
        ''' Defaults to DarkOrange, against the Gray default of quoteBorderColor. A selected quote's
        ''' border therefore differs from an unselected one unless settings make them equal.
        ''' </summary>
        Public quoteSelectedBorderColor As PTXmlColor
        Public quoteSpreadBorderColor As PTXmlColor
        Public quoteSpreadBackground As PTXmlColor

#Region "RFS Button colors"

        ''' <summary>
        ''' The RFS button defaults from Orange at the top to WhiteSmoke at the bottom, with Black
        ''' text.
        ''' </summary>
        Public backColorQuoteButtonRfsTop As PTXmlColor
        Public backColorQuoteButtonRfsBottom As PTXmlColor
        Public foreColorRfsText As PTXmlColor

        ''' <summary>
        ''' Receive text defaults to DarkGreen and pay text to DarkRed.
        ''' </summary>
        Public foreColorReceiveMainText As PTXmlColor
        Public foreColorPayMainText As PTXmlColor

#End Region

        ''' <summary>
        ''' Fills only the members that are Nothing and keeps every loaded value. Running it again
        ''' changes nothing. Every default here is repeated in Reset, so a changed default has to be
        ''' edited in both places, or a fresh object and a reset one will look different.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize

            ' Creating the font and defaulting its colour are separate checks. A font loaded
            ' without a foreColor still gets black, and the later foreColor.SetFrom calls in Reset
            ' can rely on it.
            If fontTitle Is Nothing Then
                ' The temporary Font is disposed by Using as soon as SetFrom returns. Only what
                ' SetFrom records on the PTXmlFont lasts past the block. The same
                ' create-then-dispose pattern repeats for every Arial font below.
                fontTitle = New PTXmlFont
                Using defaultFont As New Font("Arial", 9.75F)
                    fontTitle.SetFrom(defaultFont)
                End Using
            End If
            If fontTitle.foreColor Is Nothing Then
                fontTitle.foreColor = New PTXmlColor(Color.Black)
            End If

            If fontLabelBidAsk Is Nothing Then
                fontLabelBidAsk = New PTXmlFont
                Using defaultFont As New Font("Arial", 8.25F)
                    fontLabelBidAsk.SetFrom(defaultFont)
                End Using

            End If
            If fontLabelBidAsk.foreColor Is Nothing Then
                fontLabelBidAsk.foreColor = New PTXmlColor(Color.Black)
            End If
            If fontValueBidAsk Is Nothing Then
                fontValueBidAsk = New PTXmlFont
                Using defaultFont As New Font("Arial", 8.25F)
                    fontValueBidAsk.SetFrom(defaultFont)
                End Using
            End If
            If fontValueBidAsk.foreColor Is Nothing Then
                fontValueBidAsk.foreColor = New PTXmlColor(Color.Black)
            End If
            If fontPipts Is Nothing Then
                fontPipts = New PTXmlFont
                ' 20.25 points here must match the size Reset uses for fontPipts, or a reset panel
                ' would differ from a freshly filled one.
                Using defaultFont As New Font("Arial", 20.25F)
                    fontPipts.SetFrom(defaultFont)
                End Using
            End If
            If fontPipts.foreColor Is Nothing Then
                fontPipts.foreColor = New PTXmlColor(Color.Black)
            End If
            If fontLabelHighLow Is Nothing Then
                fontLabelHighLow = New PTXmlFont
                Using defaultFont As New Font("Arial", 8.25F)
                    fontLabelHighLow.SetFrom(defaultFont)
                End Using
            End If
            If fontLabelHighLow.foreColor Is Nothing Then
                fontLabelHighLow.foreColor = New PTXmlColor(Color.Black)
            End If
            If fontValueHighLow Is Nothing Then
                fontValueHighLow = New PTXmlFont
                Using defaultFont As New Font("Arial", 8.25F)
                    fontValueHighLow.SetFrom(defaultFont)
                End Using
            End If
            If fontValueHighLow.foreColor Is Nothing Then
                fontValueHighLow.foreColor = New PTXmlColor(Color.Black)
            End If

            If fontSuperscript Is Nothing Then
                ' No foreColor check follows this block, unlike the other six Arial fonts. A
                ' fontSuperscript that arrives without a colour still has none after Initialize.
                fontSuperscript = New PTXmlFont
                Using defaultFont As New Font("Arial", 14.25F)
                    fontSuperscript.SetFrom(defaultFont)
                End Using
            End If

            If backColorTitle Is Nothing Then
                ' Named colours such as White are given straight to the PTXmlColor constructor.
                ' Reset passes the same named colour to SetFrom.
                backColorTitle = New PTXmlColor(Color.White)
            End If

            If backColorLabelBidAsk Is Nothing Then
                ' Byte colours are given as four values in the same order that Reset passes to
                ' SetFrom, for example 255, 238, 232, 219 here and in Reset. Keep the two lists
                ' identical when changing one.
                backColorLabelBidAsk = New PTXmlColor(CType(255, Byte), CType(238, Byte), CType(232, Byte), CType(219, Byte))
            End If

            'Action buttons color

            If backColorQuoteButtonTop Is Nothing Then
                ' These bytes equal those of backColorBidOfferButtonTop, and the Bottom values of
                ' the two pairs also match. Each field still gets a New PTXmlColor, so they never
                ' share an instance.
                backColorQuoteButtonTop = New PTXmlColor(CType(255, Byte), CType(225, Byte), CType(252, Byte), CType(224, Byte))
            End If

            If backColorQuoteButtonBottom Is Nothing Then
                backColorQuoteButtonBottom = New PTXmlColor(CType(255, Byte), CType(238, Byte), CType(238, Byte), CType(238, Byte))
            End If

            If backColorBidOfferButtonTop Is Nothing Then
                backColorBidOfferButtonTop = New PTXmlColor(CType(255, Byte), CType(225, Byte), CType(252, Byte), CType(224, Byte))
            End If

            If backColorBidOfferButtonBottom Is Nothing Then
                backColorBidOfferButtonBottom = New PTXmlColor(CType(255, Byte), CType(238, Byte), CType(238, Byte), CType(238, Byte))
            End If

            If backColorQuoteButtonShowTicketTop Is Nothing Then
                ' The show-ticket, double-click and click Top colours all start as White. Only the
                ' Bottom bytes tell these states apart by default.
                backColorQuoteButtonShowTicketTop = New PTXmlColor(Color.White)
            End If

            If backColorQuoteButtonShowTicketBottom Is Nothing Then
                backColorQuoteButtonShowTicketBottom = New PTXmlColor(CType(255, Byte), CType(187, Byte), CType(255, Byte), CType(187, Byte))
            End If

            If backColorQuoteButtonDblClickTop Is Nothing Then
                backColorQuoteButtonDblClickTop = New PTXmlColor(Color.White)
            End If

            If backColorQuoteButtonDblClickBottom Is Nothing Then
                backColorQuoteButtonDblClickBottom = New PTXmlColor(CType(255, Byte), CType(255, Byte), CType(221, Byte), CType(136, Byte))
            End If
            If backColorQuoteButtonClickTop Is Nothing Then
                backColorQuoteButtonClickTop = New PTXmlColor(Color.White)
            End If

            If backColorQuoteButtonClickBottom Is Nothing Then
                backColorQuoteButtonClickBottom = New PTXmlColor(CType(255, Byte), CType(255, Byte), CType(85, Byte), CType(85, Byte))
            End If

            If backColorQuoteButtonHoverTop Is Nothing Then
                ' Top and Bottom of the hover state get identical bytes, 255, 190, 230, 253.
                backColorQuoteButtonHoverTop = New PTXmlColor(CType(255, Byte), CType(190, Byte), CType(230, Byte), CType(253, Byte))
            End If

            If backColorQuoteButtonHoverBottom Is Nothing Then
                backColorQuoteButtonHoverBottom = New PTXmlColor(CType(255, Byte), CType(190, Byte), CType(230, Byte), CType(253, Byte))
            End If
            If backColorPips2 Is Nothing Then
                backColorPips2 = New PTXmlColor(CType(255, Byte), CType(170, Byte), CType(170, Byte), CType(170, Byte))
            End If
            If backColorLabelHighLow Is Nothing Then
                ' 255, 221, 221, 221 is also the default for quoteHeaderBackground further down.
                ' Changing one default here does not change the other.
                backColorLabelHighLow = New PTXmlColor(CType(255, Byte), CType(221, Byte), CType(221, Byte), CType(221, Byte))
            End If
            If backColorValueHighColor Is Nothing Then
                backColorValueHighColor = New PTXmlColor(CType(255, Byte), CType(227, Byte), CType(250, Byte), CType(226, Byte))
            End If
            If highlightColor Is Nothing Then
                highlightColor = New PTXmlColor(CType(255, Byte), CType(100, Byte), CType(255, Byte), CType(139, Byte))
            End If
            If gridBorderColor Is Nothing Then
                ' gridBorderColor and quoteBorderColor both default to Gray.
                gridBorderColor = New PTXmlColor(Color.Gray)
            End If

            If optionAboveTheMoneyBackground Is Nothing Then
                optionAboveTheMoneyBackground = New PTXmlColor(Color.White)
            End If

            If optionBelowTheMoneyBackground Is Nothing Then
                optionBelowTheMoneyBackground = New PTXmlColor(CType(255, Byte), CType(250, Byte), CType(241, Byte), CType(167, Byte))
            End If

            If optionInvalidBidAskForeground Is Nothing Then
                ' 255, 150, 150, 150 here must match the bytes Reset passes for this field near
                ' the end of that method.
                optionInvalidBidAskForeground = New PTXmlColor(CType(255, Byte), CType(150, Byte), CType(150, Byte), CType(150, Byte))
            End If

            If optionBackgroundColor Is Nothing Then
                optionBackgroundColor = New PTXmlColor(CType(255, Byte), CType(229, Byte), CType(229, Byte), CType(229, Byte))
            End If

            If repeatButtonPressedTopGradientColor Is Nothing Then
                ' The pressed gradient runs from DarkOrange at the top to Orange at the bottom.
                repeatButtonPressedTopGradientColor = New PTXmlColor(Color.DarkOrange)
            End If
            If repeatButtonPressedBottomGradientColor Is Nothing Then
                repeatButtonPressedBottomGradientColor = New PTXmlColor(Color.Orange)
            End If

            If repeatButtonHoverTopGradientColor Is Nothing Then
                ' The hover gradient shares its Orange bottom with the pressed state and differs
                ' only in its White top.
                repeatButtonHoverTopGradientColor = New PTXmlColor(Color.White)
            End If
            If repeatButtonHoverBottomGradientColor Is Nothing Then
                repeatButtonHoverBottomGradientColor = New PTXmlColor(Color.Orange)
            End If
            If repeatButtonPressedBorderColor Is Nothing Then
                repeatButtonPressedBorderColor = New PTXmlColor(Color.Black)
            End If
            If repeatButtonHoverBorderColor Is Nothing Then
                repeatButtonHoverBorderColor = New PTXmlColor(Color.Black)
            End If

            'Main header font
            If mainHeaderFont Is Nothing Then
                ' Fonts created here get only a family name and a colour. Everything else about
                ' the font stays at whatever a new PTXmlFont holds.
                mainHeaderFont = New PTXmlFont
                mainHeaderFont.fontFamily = "Microsoft Sans Serif"
            End If
            If mainHeaderFont.foreColor Is Nothing Then
                mainHeaderFont.foreColor = New PTXmlColor(Color.Black)
            End If
            'End of Main header

            'Bid Ask header font
            If bidAskHeaderFont Is Nothing Then
                bidAskHeaderFont = New PTXmlFont
                bidAskHeaderFont.fontFamily = "Microsoft Sans Serif"
            End If
            If bidAskHeaderFont.foreColor Is Nothing Then
                bidAskHeaderFont.foreColor = New PTXmlColor(Color.Black)
            End If
            If bidAskHyperlinkHoverColor Is Nothing Then
                ' This is a plain colour, not a font. It has no foreColor to check, even though it
                ' sits inside the header-font block.
                bidAskHyperlinkHoverColor = New PTXmlColor(Color.DarkRed)
            End If
            'End of header

            If cashQuoteItemBackground Is Nothing Then
                ' Defaults to 255, 244, 244, 244 for each cash quote item.
                cashQuoteItemBackground = New PTXmlColor(CType(255, Byte), CType(244, Byte), CType(244, Byte), CType(244, Byte))
            End If

            If quoteHeaderBackground Is Nothing Then
                quoteHeaderBackground = New PTXmlColor(CType(255, Byte), CType(221, Byte), CType(221, Byte), CType(221, Byte))
            End If
            If quoteBorderColor Is Nothing Then
                quoteBorderColor = New PTXmlColor(Color.Gray)
            End If

            If quoteSelectedBorderColor Is Nothing Then
                ' The DarkOrange default matches repeatButtonPressedTopGradientColor, but they are
                ' separate PTXmlColor objects.
                quoteSelectedBorderColor = New PTXmlColor(Color.DarkOrange)
            End If

            If quoteSpreadBorderColor Is Nothing Then
                quoteSpreadBorderColor = New PTXmlColor(Color.White)
            End If
            If quoteSpreadBackground Is Nothing Then
                quoteSpreadBackground = New PTXmlColor(Color.Black)
            End If
            ' This block sets foreColor itself. The check below only matters when the font was
            ' loaded without one.
            If optionBelowTheMoneyFont Is Nothing Then
                optionBelowTheMoneyFont = New PTXmlFont
                optionBelowTheMoneyFont.fontFamily = "Microsoft Sans Serif"
                optionBelowTheMoneyFont.foreColor = New PTXmlColor(Color.Black)
            End If
            If optionBelowTheMoneyFont.foreColor Is Nothing Then
                optionBelowTheMoneyFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If optionAboveTheMoneyFont Is Nothing Then
                optionAboveTheMoneyFont = New PTXmlFont
                optionAboveTheMoneyFont.fontFamily = "Microsoft Sans Serif"
            End If
            If optionAboveTheMoneyFont.foreColor Is Nothing Then
                optionAboveTheMoneyFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If strikeFont Is Nothing Then
                ' Tahoma, like quoteButtonFont. These are the only two family-only fonts that do
                ' not use Microsoft Sans Serif.
                strikeFont = New PTXmlFont
                strikeFont.fontFamily = "Tahoma"
            End If
            If strikeFont.foreColor Is Nothing Then
                strikeFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If quoteTitleFont Is Nothing Then
                quoteTitleFont = New PTXmlFont
                quoteTitleFont.fontFamily = "Microsoft Sans Serif"
            End If
            If quoteTitleFont.foreColor Is Nothing Then
                quoteTitleFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If quoteButtonHeaderFont Is Nothing Then
                quoteButtonHeaderFont = New PTXmlFont
                quoteButtonHeaderFont.fontFamily = "Microsoft Sans Serif"
            End If
            If quoteButtonHeaderFont.foreColor Is Nothing Then
                quoteButtonHeaderFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If quoteButtonFont Is Nothing Then
                quoteButtonFont = New PTXmlFont
                quoteButtonFont.fontFamily = "Tahoma"
            End If
            If quoteButtonFont.foreColor Is Nothing Then
                quoteButtonFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If quoteSpreadFont Is Nothing Then
                quoteSpreadFont = New PTXmlFont
                quoteSpreadFont.fontFamily = "Microsoft Sans Serif"
            End If
            If quoteSpreadFont.foreColor Is Nothing Then
                ' White is the only non-Black foreColor default among the fonts. It stands out
                ' against the Black quoteSpreadBackground set above.
                quoteSpreadFont.foreColor = New PTXmlColor(Color.White)
            End If

            'rfs Quote
            If backColorQuoteButtonRfsTop Is Nothing Then
                ' The RFS defaults use named colours only: Orange, WhiteSmoke and Black.
                backColorQuoteButtonRfsTop = New PTXmlColor(Color.Orange)
            End If
            If backColorQuoteButtonRfsBottom Is Nothing Then
                backColorQuoteButtonRfsBottom = New PTXmlColor(Color.WhiteSmoke)
            End If
            If foreColorRfsText Is Nothing Then
                foreColorRfsText = New PTXmlColor(Color.Black)
            End If

            If foreColorReceiveMainText Is Nothing Then
                ' Receive and pay text colours are filled last. As with every other member, a
                ' loaded value is kept.
                foreColorReceiveMainText = New PTXmlColor(Color.DarkGreen)
            End If
            If foreColorPayMainText Is Nothing Then
                foreColorPayMainText = New PTXmlColor(Color.DarkRed)
            End If
        End Sub
        ''' <summary>
        ''' Initialize runs first so that no field is Nothing. Without it, every SetFrom below would
        ''' throw a NullReferenceException on a settings object loaded with members missing.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            ' Where a member was Nothing, Initialize creates it with its default and the SetFrom
            ' below writes that default again. Where a member was loaded, SetFrom overwrites it.
            ' Either way the member ends at the default.
            Initialize()
            ' Values are written into the existing objects rather than replacing them. Any code
            ' that already holds one of these instances keeps the same object.
            Using defaultFont As New Font("Arial", 9.75F)
                fontTitle.SetFrom(defaultFont)
            End Using
            ' foreColor is not Nothing here because Initialize gave a colour to every Arial font
            ' except fontSuperscript. That is also why no foreColor line follows fontSuperscript
            ' below.
            fontTitle.foreColor.SetFrom(Color.Black)

            Using defaultFont As New Font("Arial", 8.25F)
                fontLabelBidAsk.SetFrom(defaultFont)
            End Using
            fontLabelBidAsk.foreColor.SetFrom(Color.Black)

            Using defaultFont As New Font("Arial", 8.25F)
                fontValueBidAsk.SetFrom(defaultFont)
            End Using
            fontValueBidAsk.foreColor.SetFrom(Color.Black)

            Using defaultFont As New Font("Arial", 20.25F)
                fontPipts.SetFrom(defaultFont)
            End Using
            fontPipts.foreColor.SetFrom(Color.Black)
            ' Only the size and other Font-derived values of fontSuperscript are reset. Its colour
            ' is left as it was.
            Using defaultFont As New Font("Arial", 14.25F)
                fontSuperscript.SetFrom(defaultFont)
            End Using

            Using defaultFont As New Font("Arial", 8.25F)
                fontLabelHighLow.SetFrom(defaultFont)
            End Using
            fontLabelHighLow.foreColor.SetFrom(Color.Black)

            Using defaultFont As New Font("Arial", 8.25F)
                fontValueHighLow.SetFrom(defaultFont)
            End Using
            fontValueHighLow.foreColor.SetFrom(Color.Black)

            backColorTitle.SetFrom(Color.White)
            backColorLabelBidAsk.SetFrom(CType(255, Byte), CType(238, Byte), CType(232, Byte), CType(219, Byte))

            ' The quote pair and the bid/offer pair are reset to the same bytes. Each SetFrom
            ' writes its own object.
            backColorQuoteButtonTop.SetFrom(CType(255, Byte), CType(225, Byte), CType(252, Byte), CType(224, Byte))
            backColorQuoteButtonBottom.SetFrom(CType(255, Byte), CType(238, Byte), CType(238, Byte), CType(238, Byte))

            backColorBidOfferButtonTop.SetFrom(CType(255, Byte), CType(225, Byte), CType(252, Byte), CType(224, Byte))
            backColorBidOfferButtonBottom.SetFrom(CType(255, Byte), CType(238, Byte), CType(238, Byte), CType(238, Byte))

            backColorQuoteButtonShowTicketTop.SetFrom(Color.White)
            backColorQuoteButtonShowTicketBottom.SetFrom(CType(255, Byte), CType(187, Byte), CType(255, Byte), CType(187, Byte))

            backColorQuoteButtonDblClickTop.SetFrom(Color.White)
            backColorQuoteButtonDblClickBottom.SetFrom(CType(255, Byte), CType(255, Byte), CType(221, Byte), CType(136, Byte))

            backColorQuoteButtonClickTop.SetFrom(Color.White)
            backColorQuoteButtonClickBottom.SetFrom(CType(255, Byte), CType(255, Byte), CType(85, Byte), CType(85, Byte))

            ' Both hover ends are reset to identical bytes, matching Initialize.
            backColorQuoteButtonHoverTop.SetFrom(CType(255, Byte), CType(190, Byte), CType(230, Byte), CType(253, Byte))
            backColorQuoteButtonHoverBottom.SetFrom(CType(255, Byte), CType(190, Byte), CType(230, Byte), CType(253, Byte))


            backColorPips2.SetFrom(CType(255, Byte), CType(170, Byte), CType(170, Byte), CType(170, Byte))
            backColorLabelHighLow.SetFrom(CType(255, Byte), CType(221, Byte), CType(221, Byte), CType(221, Byte))
            backColorValueHighColor.SetFrom(CType(255, Byte), CType(227, Byte), CType(250, Byte), CType(226, Byte))
            highlightColor.SetFrom(CType(255, Byte), CType(100, Byte), CType(255, Byte), CType(139, Byte))
            gridBorderColor.SetFrom(Color.Gray)

            ' optionInvalidBidAskForeground belongs with these option colours but is reset further
            ' down, after the fonts.
            optionAboveTheMoneyBackground.SetFrom(Color.White)
            optionBelowTheMoneyBackground.SetFrom(CType(255, Byte), CType(250, Byte), CType(241, Byte), CType(167, Byte))
            optionBackgroundColor.SetFrom(CType(255, Byte), CType(229, Byte), CType(229, Byte), CType(229, Byte))

            repeatButtonPressedTopGradientColor.SetFrom(Color.DarkOrange)
            repeatButtonPressedBottomGradientColor.SetFrom(Color.Orange)
            repeatButtonHoverTopGradientColor.SetFrom(Color.White)
            repeatButtonHoverBottomGradientColor.SetFrom(Color.Orange)
            repeatButtonPressedBorderColor.SetFrom(Color.Black)
            repeatButtonHoverBorderColor.SetFrom(Color.Black)

            ' Header and option fonts are reset only by family and colour. Other font properties
            ' are not touched by this method.
            mainHeaderFont.fontFamily = "Microsoft Sans Serif"
            mainHeaderFont.foreColor.SetFrom(Color.Black)
            bidAskHeaderFont.fontFamily = "Microsoft Sans Serif"
            bidAskHeaderFont.foreColor.SetFrom(Color.Black)
            ' A hover colour reset among the header fonts. It has no font of its own.
            bidAskHyperlinkHoverColor.SetFrom(Color.DarkRed)
            cashQuoteItemBackground.SetFrom(CType(255, Byte), CType(244, Byte), CType(244, Byte), CType(244, Byte))
            quoteHeaderBackground.SetFrom(CType(255, Byte), CType(221, Byte), CType(221, Byte), CType(221, Byte))
            quoteBorderColor.SetFrom(Color.Gray)
            quoteSelectedBorderColor.SetFrom(Color.DarkOrange)

            quoteSpreadBorderColor.SetFrom(Color.White)
            quoteSpreadBackground.SetFrom(Color.Black)
            ' The option and strike fonts get back only their family and colour. Any size loaded
            ' from settings survives Reset.
            optionBelowTheMoneyFont.fontFamily = "Microsoft Sans Serif"
            optionBelowTheMoneyFont.foreColor.SetFrom(Color.Black)
            optionAboveTheMoneyFont.fontFamily = "Microsoft Sans Serif"
            optionAboveTheMoneyFont.foreColor.SetFrom(Color.Black)
            strikeFont.fontFamily = "Tahoma"
            strikeFont.foreColor.SetFrom(Color.Black)
            quoteTitleFont.fontFamily = "Microsoft Sans Serif"
            quoteTitleFont.foreColor.SetFrom(Color.Black)

            quoteButtonHeaderFont.fontFamily = "Microsoft Sans Serif"
            quoteButtonHeaderFont.foreColor.SetFrom(Color.Black)
            quoteButtonFont.fontFamily = "Tahoma"
            quoteButtonFont.foreColor.SetFrom(Color.Black)
            quoteSpreadFont.fontFamily = "Microsoft Sans Serif"
            ' White here matches the Initialize default for this font, so a reset spread keeps
            ' white text on the Black background set just above.
            quoteSpreadFont.foreColor.SetFrom(Color.White)

            ' Placed after the fonts but still before the method ends. No later line reads it, so
            ' the position has no effect.
            optionInvalidBidAskForeground.SetFrom(CType(255, Byte), CType(150, Byte), CType(150, Byte), CType(150, Byte))


            'rfs Quote
            backColorQuoteButtonRfsTop.SetFrom(Color.Orange)
            ' The RFS colours are written into the existing objects, like every member above.
            backColorQuoteButtonRfsBottom.SetFrom(Color.WhiteSmoke)
            foreColorRfsText.SetFrom(Color.Black)

            ' These are the last two members reset. After this line every reference field holds
            ' its Initialize default.
            foreColorReceiveMainText.SetFrom(Color.DarkGreen)
            foreColorPayMainText.SetFrom(Color.DarkRed)
        End Sub
    End Class
    ''' <summary>
    ''' Settings group for price-change flashing: the colours for a rising and a falling price, how
    ''' long the swap lasts, and which part of the cell flashes.
    ''' </summary>
    Public Class PTPriceChangeStyle
        Implements IPTStyle


        ''' <summary>
        ''' Defaults to Green for a rising price. foreColorPriceDecreased defaults to Red for a
        ''' falling one.
        ''' </summary>
        Public foreColorPriceIncreased As PTXmlColor
        Public foreColorPriceDecreased As PTXmlColor
        ''' <summary>
        ''' Initialize never sets this, so it stays 0 until Reset gives it 250. Initialize only
        ''' handles members that can be Nothing, and an Integer cannot.
        ''' </summary>
        Public colorSwapDuration As Integer

        ''' <summary>
        ''' This initializer gives the same value that Reset restores, so a new object already has
        ''' the default mode.
        ''' </summary>
        Public flashMode As FlashModes = FlashModes.Background

        ''' <summary>
        ''' Only the two colours can be missing. The duration and mode are value types and are left
        ''' as they are.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize
            If foreColorPriceIncreased Is Nothing Then
                ' Only created when missing. A loaded colour is kept.
                foreColorPriceIncreased = New PTXmlColor(Color.Green)
            End If

            If foreColorPriceDecreased Is Nothing Then
                foreColorPriceDecreased = New PTXmlColor(Color.Red)
            End If
        End Sub
        ''' <summary>
        ''' Initialize first so both colours exist before SetFrom writes into them.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            Initialize()
            ' Both colours are written in place, so a caller holding either PTXmlColor sees the
            ' default without fetching it again.
            foreColorPriceIncreased.SetFrom(Color.Green)
            foreColorPriceDecreased.SetFrom(Color.Red)
            ' This is the only line in the class that assigns colorSwapDuration.
            colorSwapDuration = 250
            ' Qualifying the enum with the class name gives the same value as
            ' FlashModes.Background. It restores the value the field initializer sets.
            flashMode = PTPriceChangeStyle.FlashModes.Background
        End Sub
        ''' <summary>
        ''' Numbers are explicit, so each mode keeps its value even if the members are reordered.
        ''' </summary>
        Public Enum FlashModes
            ''' <summary>
            ''' 0 is the value any FlashModes variable holds when nothing assigns it. A FlashModes
            ''' with no initializer therefore means Off.
            ''' </summary>
            Off = 0
            Background = 1
            Foreground = 2
        End Enum

    End Class

    ''' <summary>
    ''' Settings group for the colours of the two margin levels and whether margin utilization is
    ''' shown.
    ''' </summary>
    Public Class PTMarginLevelStyle
        Implements IPTStyle

        ''' <summary>
        ''' Initialize cannot tell a missing Boolean from False, so the True default is set here,
        ''' when the object is built.
        ''' </summary>
        Sub New()
            showMarginUtilization = True
        End Sub

        ''' <summary>
        ''' foreColorMinimum defaults to Red and foreColorMaintenance to MediumPurple, both set in
        ''' Initialize and again in Reset.
        ''' </summary>
        Public foreColorMinimum As PTXmlColor
        Public foreColorMaintenance As PTXmlColor
        ''' <summary>
        ''' A Boolean cannot be Nothing, so only the constructor and Reset give this flag a value.
        ''' Initialize leaves it alone.
        ''' </summary>
        Public showMarginUtilization As Boolean

        ''' <summary>
        ''' Fills only colours that are Nothing. showMarginUtilization is not changed here.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize
            If foreColorMinimum Is Nothing Then
                ' Created only when missing, so a loaded colour for the minimum level is kept.
                foreColorMinimum = New PTXmlColor(Color.Red)
            End If
            If foreColorMaintenance Is Nothing Then
                foreColorMaintenance = New PTXmlColor(Color.MediumPurple)
            End If
        End Sub

        ''' <summary>
        ''' Initialize first so both colours exist before SetFrom. The flag is set back to True, the
        ''' same value the constructor gives.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            Initialize()
            ' Initialize has already run, so both colours exist and SetFrom writes into them
            ' rather than creating new objects.
            foreColorMinimum.SetFrom(Color.Red)
            foreColorMaintenance.SetFrom(Color.MediumPurple)
            ' Same True as the constructor, so a reset object and a newly built one agree on this
            ' flag.
            showMarginUtilization = True
        End Sub
    End Class
End Namespace
