' Builds a preferences dialog whose tree view lists one node per style group, each node's Tag
' holding a PTPreferencePanel of PTPreferenceItem entries. Each item starts from the current value
' in the workspace styles and a default taken from a freshly Reset style object. Each item's
' OnSave handler copies its edited value back into mWorkspace.styles. Selecting a node swaps that
' panel's controls into PanelRight, and Apply, OK or Reload saves every panel in mPanels and then
' restyles the application. A few choices are tracked in mTempUseLookAndFeel and
' mTempPriceChangeFlashMode rather than in items, so their handlers enable ButtonApply directly.
' Panel_OnChanged enables it for ordinary edits.
Imports ProTrader.Base
Imports ProTrader.workspace
Imports ProTrader.config
Imports ProTrader.Strings
Imports DevExpress.XtraEditors
Imports ProTrader.Controls
Imports Models

Namespace Forms
Public Partial Class PTFormPreferences
    Inherits PTForm

    Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)
        ' MyBase.New must run first. In Visual Basic the field initializers, including mWorkspace,
        ' run right after it and before the rest of this body, so mWorkspace is already assigned
        ' when the language handler is wired below.
        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        If mWorkspace IsNot Nothing Then AddHandler mWorkspace.OnLanguageUpdate, AddressOf UpdateLanguage
    End Sub

    ''' <summary>
    ''' Holds every preference panel built by the Create methods, in creation order. SetPanelText
    ''' walks it to relabel panels, UpdatePreferences walks it to call Save, and CreateStyles clears
    ''' it before rebuilding so no panel is saved twice.
    ''' </summary>
    Private mPanels As New ArrayList
    ''' <summary>
    ''' Read once when the form is constructed. Every OnSave handler in this form writes into the
    ''' styles of this instance, and the constructor subscribes to its OnLanguageUpdate event.
    ''' </summary>
    Private mWorkspace As workspace.PTWorkspace = Main.Main.workspace

    ''' <summary>
    ''' Fills the language combo with a single entry whose stored value is "en" and whose shown text
    ''' is the localized English title. The remaining argument is passed to SetControl unchanged.
    ''' </summary>
    Private Sub Language_OnInitializeCombo(ByRef combo As PTStylableLookUpEdit)
        Dim items As New List(Of PTListItem(Of String))
        items.Add(New PTListItem(Of String)("en", mStrings.GetValue("title.english")))

        PTListItem(Of String).SetControl(combo, items, -1)
    End Sub

    ''' <summary>
    ''' Stores the chosen combo value straight into the configuration parameters, not into the
    ''' workspace styles like the other handlers.
    ''' </summary>
    Private Sub Language_OnSave(ByRef sender As PTPreferenceItem)
        Main.Main.config.parameters.language = sender.value
    End Sub

    ''' <summary>
    ''' Builds a panel with one combo item for the language. It defaults to "en" and starts from the
    ''' configured language. The panel is registered in mPanels and hooked to Panel_OnChanged like
    ''' the style panels, but it gets its own top-level tree node instead of a child of mStyles.
    ''' </summary>
    Private Sub CreateLanguagePanel()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            item = .AddNewItem("lbl.language")
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        With item
            .defaultValue = "en"
            .isCombo = True
            .value = Main.Main.config.parameters.language
            AddHandler .OnInitializeCombo, AddressOf Language_OnInitializeCombo
            AddHandler .OnSave, AddressOf Language_OnSave
        End With

        ' The node text is the item's Text. Tag points at the panel, which is how
        ' TreeView_AfterSelect finds the panel whose controls it must create.
        TreeView.Nodes.Add(item.Text).Tag = prefPanel
    End Sub

    ''' <summary>
    ''' Builds the window-style panel: the font with its fore colour, the back colour with a
    ''' look-and-feel check box, the button back colour, and the three boolean window options. It
    ''' keeps references to the two colour items so the check box can toggle their buttons later.
    ''' </summary>
    Private Sub CreateWindowStylePanel()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        ' Defaults come from a new PTWindowStyle after Reset, not from the workspace, so each
        ' item's default is the reset style value and not whatever the user saved last.
        Dim defaultWindowStyles As New PTWindowStyle
        defaultWindowStyles.Reset()

        With prefPanel
            'Window Style
            item = .AddNewItem("lbl.font")
            With item
                ' Font items carry two values: the Font itself in value and its colour in
                ' foreColor. Each has its own default, and WindowStyle_Font_OnSave writes both
                ' back.
                .value = mWorkspace.styles.window.font.ToFont
                .defaultValue = defaultWindowStyles.font.ToFont
                .foreColor = mWorkspace.styles.window.font.foreColor.ToColor
                .defaultForeColor = defaultWindowStyles.font.foreColor.ToColor

                .isEnabled = True
            End With
            AddHandler item.OnSave, AddressOf WindowStyle_Font_OnSave

            item = .AddNewItem("lbl.backcolor")
            With item
                .value = mWorkspace.styles.window.backColor.ToColor
                .defaultValue = defaultWindowStyles.backColor.ToColor
                .setEnabled = True

                ' The colour can only be edited while look and feel is off. For example, if
                ' useLookAndFeel is True the item starts disabled, and
                ' WindowStyle_UseLookAndFeel_Click later flips the live buttons to match the check
                ' box.
                .isEnabled = Not mWorkspace.styles.window.useLookAndFeel
            End With
            ' Kept in a field because the check box click handler must reach this item's
            ' selectButton and setDefaultButton after this method has returned.
            mBackColorItem = item
            AddHandler item.OnSave, AddressOf WindowStyle_BackColor_OnSave

            ' The check box is attached as an extra control of the back-colour item rather than
            ' being an item of its own. Its Tag holds a string key, and its state is committed
            ' through WindowStyle_BackColor_OnSave.
            Dim check As New System.Windows.Forms.CheckBox
            item.extraControls.Add(check)
            With check
                .Tag = "lbl.win.style.use.look.and.feel" 'Use Look And Feel instead of backcolor
                .Checked = mWorkspace.styles.window.useLookAndFeel
                ' Seeding the temp field with the stored flag means that saving the back colour
                ' without ever clicking the box writes the same flag back unchanged.
                mTempUseLookAndFeel = mWorkspace.styles.window.useLookAndFeel
                ' The Using block disposes the Graphics object after measuring. MeasureString
                ' returns Single sizes that are converted to Integer on assignment. For example, a
                ' measured height of 13.6 becomes CInt 14, so Height is 28.
                Using g As System.Drawing.Graphics = .CreateGraphics
                    .Width = g.MeasureString(.Text, .Font).Width
                    .Height = CInt(g.MeasureString(.Text, .Font).Height) * 2
                End Using
                ' Clicking the box only updates mTempUseLookAndFeel and the button states. The
                ' workspace flag changes when the back-colour item is saved.
                AddHandler .Click, AddressOf WindowStyle_UseLookAndFeel_Click
            End With

            ' Same pattern as the back colour: disabled while look and feel is on, and kept in
            ' mButtonBackColorItem so the click handler can toggle it.
            item = .AddNewItem("lbl.btn.backcolor")
            With item
                .value = mWorkspace.styles.window.buttonBackColor.ToColor
                .defaultValue = defaultWindowStyles.buttonBackColor.ToColor
                .setEnabled = True

                .isEnabled = Not mWorkspace.styles.window.useLookAndFeel
            End With
            mButtonBackColorItem = item
            AddHandler item.OnSave, AddressOf WindowStyle_ButtonBackColor_OnSave

            ' Boolean items hold the flag directly in value. Their defaults are literal True or
            ' False here, not read from defaultWindowStyles.
            item = .AddNewItem("lbl.win.style.maximize")  'Maximize:"
            With item
                .value = mWorkspace.styles.window.maximizeBox
                .defaultValue = True
                .isEnabled = True
            End With
            AddHandler item.OnSave, AddressOf WindowStyle_Maximize_OnSave

            item = .AddNewItem("lbl.win.style.minimize") 'Minimize:"
            With item
                .value = mWorkspace.styles.window.minimizeBox
                .defaultValue = True
                .isEnabled = True
            End With
            AddHandler item.OnSave, AddressOf WindowStyle_Minimize_OnSave

            ' Unlike the maximize and minimize boxes, the tool border defaults to False.
            item = .AddNewItem("lbl.win.style.toolborder") 'Window Border:"
            With item
                .value = mWorkspace.styles.window.toolBorder
                .defaultValue = False
                .isEnabled = True
            End With
            AddHandler item.OnSave, AddressOf WindowStyle_ToolBorder_OnSave
            ' Adds this panel's node under the styles root, keyed by the string so that
            ' SetNodeText can localize it and UpdatePreferences can find it again by name.
            .AddNewNode(mStyles.Nodes, "title.style.window")
        End With
    End Sub

    ''' <summary>
    ''' The font and its colour are stored separately in the style, so both SetFrom calls are
    ''' needed. Skipping the second would save a new font but keep the old colour.
    ''' </summary>
    Public Sub WindowStyle_Font_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.font.SetFrom(sender.value)
        mWorkspace.styles.window.font.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' The check box has no OnSave of its own, so the look-and-feel flag is committed here together
    ''' with the back colour, taken from the temp field the click handler maintains.
    ''' </summary>
    Public Sub WindowStyle_BackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.backColor.SetFrom(sender.value)
        mWorkspace.styles.window.useLookAndFeel = mTempUseLookAndFeel
    End Sub

    ''' <summary>
    ''' Holds the check box state between clicks and the next save. It is seeded from the workspace
    ''' when the window-style panel is built.
    ''' </summary>
    Private mTempUseLookAndFeel As Boolean

    ''' <summary>
    ''' Writes only the colour. The look-and-feel flag is committed by the back-colour handler.
    ''' </summary>
    Public Sub WindowStyle_ButtonBackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.buttonBackColor.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' sender.value is assigned late-bound to the boolean style flag. The same holds for
    ''' minimizeBox and toolBorder below.
    ''' </summary>
    Public Sub WindowStyle_Maximize_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.maximizeBox = sender.value
    End Sub

    Public Sub WindowStyle_Minimize_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.minimizeBox = sender.value
    End Sub

    Public Sub WindowStyle_ToolBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.toolBorder = sender.value
    End Sub


    ''' <summary>
    ''' Writes the item value directly into useLookAndFeel, unlike the temp-field path used by
    ''' WindowStyle_BackColor_OnSave.
    ''' </summary>
    Public Sub WindowStyle_UseLookAndFeel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.useLookAndFeel = sender.value
    End Sub

    ''' <summary>
    ''' This records useLookAndFeel in mTempUseLookAndFeel when the box is clicked; the back-colour
    ''' OnSave handler writes it into the workspace styles when Apply is pressed. The late-bound
    ''' sender.checked call needs Option Strict Off.
    ''' </summary>
    Private Sub WindowStyle_UseLookAndFeel_Click(sender As Object, e As System.EventArgs)
        mTempUseLookAndFeel = sender.checked

        ' Applies the same rule used when the items were built (editable only when look and feel
        ' is off), but to the live buttons of both colour items, so the user sees the effect
        ' before saving.
        mBackColorItem.selectButton.Enabled = Not sender.checked
        mBackColorItem.setDefaultButton.Enabled = Not sender.checked

        mButtonBackColorItem.selectButton.Enabled = Not sender.checked
        mButtonBackColorItem.setDefaultButton.Enabled = Not sender.checked

        ' The check box is not one of the panel's item values, so this handler enables Apply
        ' itself instead of relying on Panel_OnChanged.
        ButtonApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the chat-control panel from six font items: received, sent, date-time, dealer id,
    ''' client id and entered text. Each carries a font and a fore colour, with defaults from a
    ''' Reset PTChatCntrlStyle.
    ''' </summary>
    Private Sub CreateChatControlStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        ' A fresh style object reset to its defaults supplies the defaultValue and
        ' defaultForeColor of each item, so the current workspace values never leak into the
        ' defaults.
        Dim defaultChatStyles As New PTChatCntrlStyle
        defaultChatStyles.Reset()

        With prefPanel
            'Chat Control Style
            item = .AddNewItem("lbl.chart.cntrl.style.received.text.font") ' Received Text Font
            With item
                .value = mWorkspace.styles.chatCntrl.receivedTextFont.ToFont
                .defaultValue = defaultChatStyles.receivedTextFont.ToFont
                .foreColor = mWorkspace.styles.chatCntrl.receivedTextFont.foreColor.ToColor
                .defaultForeColor = defaultChatStyles.receivedTextFont.foreColor.ToColor
            End With
            ' The handler names say ChartControl, but each writes into styles.chatCntrl, the same
            ' object these items were read from.
            AddHandler item.OnSave, AddressOf ChartControl_ReceivedTextFont_OnSave

            item = .AddNewItem("lbl.chart.cntrl.style.sent.text.font") ' Send Text Font
            With item
                .value = mWorkspace.styles.chatCntrl.sentTextFont.ToFont
                .defaultValue = defaultChatStyles.sentTextFont.ToFont
                .foreColor = mWorkspace.styles.chatCntrl.sentTextFont.foreColor.ToColor
                .defaultForeColor = defaultChatStyles.sentTextFont.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf ChartControl_SentTextFont_OnSave

            item = .AddNewItem("lbl.chart.cntrl.style.date.time.font")
            With item
                .value = mWorkspace.styles.chatCntrl.dateTimeFont.ToFont
                .defaultValue = defaultChatStyles.dateTimeFont.ToFont
                .foreColor = mWorkspace.styles.chatCntrl.dateTimeFont.foreColor.ToColor
                .defaultForeColor = defaultChatStyles.dateTimeFont.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf ChartControl_DateTimeFont_OnSave

            item = .AddNewItem("lbl.chart.cntrl.style.dealer.id.font") '"Dealer ID Font"
            With item
                .value = mWorkspace.styles.chatCntrl.dealerIdFont.ToFont
                .defaultValue = defaultChatStyles.dealerIdFont.ToFont
                .foreColor = mWorkspace.styles.chatCntrl.dealerIdFont.foreColor.ToColor
                .defaultForeColor = defaultChatStyles.dealerIdFont.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf ChartControl_DealerIdFont_OnSave

            item = .AddNewItem("lbl.chart.cntrl.style.client.id.font")
            With item
                .value = mWorkspace.styles.chatCntrl.clientIdFont.ToFont
                .defaultValue = defaultChatStyles.clientIdFont.ToFont
                .foreColor = mWorkspace.styles.chatCntrl.clientIdFont.foreColor.ToColor
                .defaultForeColor = defaultChatStyles.clientIdFont.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf ChartControl_ClientIdFont_OnSave

            item = .AddNewItem("lbl.chart.cntrl.style.entered.text.font")
            With item
                .value = mWorkspace.styles.chatCntrl.enteredTextFont.ToFont
                .defaultValue = defaultChatStyles.enteredTextFont.ToFont
                .foreColor = mWorkspace.styles.chatCntrl.enteredTextFont.foreColor.ToColor
                .defaultForeColor = defaultChatStyles.enteredTextFont.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf ChartControl_EnteredTextFont_OnSave
            ' Registered under the styles root with this title key. It is the last child added by
            ' CreateStyles.
            .AddNewNode(mStyles.Nodes, "title.chat.control")
        End With
    End Sub

    ''' <summary>
    ''' Each chat font handler writes the font and then its fore colour into the matching chatCntrl
    ''' member, mirroring the value and foreColor pair set when the item was built.
    ''' </summary>
    Public Sub ChartControl_ReceivedTextFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chatCntrl.receivedTextFont.SetFrom(sender.value)
        mWorkspace.styles.chatCntrl.receivedTextFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub ChartControl_SentTextFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chatCntrl.sentTextFont.SetFrom(sender.value)
        mWorkspace.styles.chatCntrl.sentTextFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub ChartControl_DateTimeFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chatCntrl.dateTimeFont.SetFrom(sender.value)
        mWorkspace.styles.chatCntrl.dateTimeFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub ChartControl_DealerIdFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chatCntrl.dealerIdFont.SetFrom(sender.value)
        mWorkspace.styles.chatCntrl.dealerIdFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub ChartControl_ClientIdFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chatCntrl.clientIdFont.SetFrom(sender.value)
        mWorkspace.styles.chatCntrl.clientIdFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub ChartControl_EnteredTextFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chatCntrl.enteredTextFont.SetFrom(sender.value)
        mWorkspace.styles.chatCntrl.enteredTextFont.foreColor.SetFrom(sender.foreColor)
    End Sub


    ''' <summary>
    ''' Builds the cash-control panel: fourteen colour items (backgrounds, gradient stops, text and
    ''' option colours) followed by six font items that also carry a fore colour. Defaults come from
    ''' a Reset PTCashCntrlStyle.
    ''' </summary>
    Private Sub CreateCashControlStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        ' Defaults for every item in this panel come from this reset instance, not from the live
        ' workspace style.
        Dim defaultCashStyles As New PTCashCntrlStyle
        defaultCashStyles.Reset()

        With prefPanel
            'Cash Control Style
            item = .AddNewItem("lbl.cash.cntrl.style.backcolor.title")
            With item
                .value = mWorkspace.styles.cashCntrl.backColorTitle.ToColor
                .defaultValue = defaultCashStyles.backColorTitle.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_BackColorTitle_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.backcolor.label.bid") ' Bid/Offer Label BGC:"
            With item
                .value = mWorkspace.styles.cashCntrl.backColorLabelBidAsk.ToColor
                .defaultValue = defaultCashStyles.backColorLabelBidAsk.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_BackColorLabelBidAsk_OnSave

            ' The quote-button top and bottom gradient colours are separate items, each saved by
            ' its own handler into backColorQuoteButtonTop and backColorQuoteButtonBottom.
            item = .AddNewItem("lbl.cash.cntrl.style.quote.button.top.gradient.color")
            With item
                .value = mWorkspace.styles.cashCntrl.backColorQuoteButtonTop.ToColor
                .defaultValue = defaultCashStyles.backColorQuoteButtonTop.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_QuoteButtonBackColorTopGradient_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.quote.button.bottom.gradient.color")
            With item
                .value = mWorkspace.styles.cashCntrl.backColorQuoteButtonBottom.ToColor
                .defaultValue = defaultCashStyles.backColorQuoteButtonBottom.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_QuoteButtonBackColorBottomGradient_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.quote.button.rfs.top.color")
            With item
                .value = mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsTop.ToColor
                .defaultValue = defaultCashStyles.backColorQuoteButtonRfsTop.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_QuoteButtonRfsTopBackgroundColor_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.quote.button.rfs.bottom.color")
            With item
                .value = mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsBottom.ToColor
                .defaultValue = defaultCashStyles.backColorQuoteButtonRfsBottom.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_QuoteButtonRfsBottomBackgroundColor_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.quote.button.pay.main.color")
            With item
                .value = mWorkspace.styles.cashCntrl.foreColorPayMainText.ToColor
                .defaultValue = defaultCashStyles.foreColorPayMainText.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_QuoteButtonPayMainTextColor_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.quote.button.receive.main.color")
            With item
                .value = mWorkspace.styles.cashCntrl.foreColorReceiveMainText.ToColor
                .defaultValue = defaultCashStyles.foreColorReceiveMainText.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_QuoteButtonReceiveMainTextColor_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.backcolor.pips.bottom")
            With item
                .value = mWorkspace.styles.cashCntrl.backColorPips2.ToColor
                .defaultValue = defaultCashStyles.backColorPips2.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_BackColorPips2_OnSave

            ' The above-the-money and below-the-money backgrounds and the invalid bid/ask
            ' foreground are kept in cashCntrl, next to the quote-button colours.
            item = .AddNewItem("lbl.cash.cntrl.style.options.above.the.money.back.color")
            With item
                .value = mWorkspace.styles.cashCntrl.optionAboveTheMoneyBackground.ToColor
                .defaultValue = defaultCashStyles.optionAboveTheMoneyBackground.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_OptionQuoteControlAboveTheMoneyBackColor_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.options.below.the.money.back.color")
            With item
                .value = mWorkspace.styles.cashCntrl.optionBelowTheMoneyBackground.ToColor
                .defaultValue = defaultCashStyles.optionBelowTheMoneyBackground.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_OptionQuoteControlBelowTheMoneyBackColor_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.options.invalid.bid.ask.foreground.color")
            With item
                .value = mWorkspace.styles.cashCntrl.optionInvalidBidAskForeground.ToColor
                .defaultValue = defaultCashStyles.optionInvalidBidAskForeground.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_InvalidBidAskForeground_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.backcolor.label.high.low") ' H/L Label BGC
            With item
                .value = mWorkspace.styles.cashCntrl.backColorLabelHighLow.ToColor
                .defaultValue = defaultCashStyles.backColorLabelHighLow.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_BackColorLabelHighLow_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.backcolor.value.high.low") 'H/L Value Highlight Background color
            With item
                .value = mWorkspace.styles.cashCntrl.backColorValueHighColor.ToColor
                .defaultValue = defaultCashStyles.backColorValueHighColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_BackColorValueHighLow_OnSave

            ' From here on the items are fonts. Each sets foreColor and defaultForeColor as well,
            ' and its handler writes both back.
            item = .AddNewItem("lbl.cash.cntrl.style.font.title") 'Title Font:()
            With item
                .value = mWorkspace.styles.cashCntrl.fontTitle.ToFont
                .defaultValue = defaultCashStyles.fontTitle.ToFont
                .foreColor = mWorkspace.styles.cashCntrl.fontTitle.foreColor.ToColor
                .defaultForeColor = defaultCashStyles.fontTitle.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_FontTitle_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.font.label.bid") 'Bid/Oofer label font:
            With item
                .value = mWorkspace.styles.cashCntrl.fontLabelBidAsk.ToFont
                .defaultValue = defaultCashStyles.fontLabelBidAsk.ToFont
                .foreColor = mWorkspace.styles.cashCntrl.fontLabelBidAsk.foreColor.ToColor
                .defaultForeColor = defaultCashStyles.fontLabelBidAsk.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_FontLabelBidAsk_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.font.value.bid") 'Bid/Offer Value Font:()
            With item
                .value = mWorkspace.styles.cashCntrl.fontValueBidAsk.ToFont
                .defaultValue = defaultCashStyles.fontValueBidAsk.ToFont
                .foreColor = mWorkspace.styles.cashCntrl.fontValueBidAsk.foreColor.ToColor
                .defaultForeColor = defaultCashStyles.fontValueBidAsk.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_FontBidAskValue_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.font.pips") 'Pips Font:()
            With item
                ' The style member name fontPipts is used as it stands, both here and in
                ' CashControl_FontPips_OnSave.
                .value = mWorkspace.styles.cashCntrl.fontPipts.ToFont
                .defaultValue = defaultCashStyles.fontPipts.ToFont
                .foreColor = mWorkspace.styles.cashCntrl.fontPipts.foreColor.ToColor
                .defaultForeColor = defaultCashStyles.fontPipts.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_FontPips_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.font.label.high.low") 'H/L Label font:()
            With item
                .value = mWorkspace.styles.cashCntrl.fontLabelHighLow.ToFont
                .defaultValue = defaultCashStyles.fontLabelHighLow.ToFont
                .foreColor = mWorkspace.styles.cashCntrl.fontLabelHighLow.foreColor.ToColor
                .defaultForeColor = defaultCashStyles.fontLabelHighLow.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_FontHighLowLabel_OnSave

            item = .AddNewItem("lbl.cash.cntrl.style.font.value.high.low")  ' H/L Value Font:()"
            With item
                .value = mWorkspace.styles.cashCntrl.fontValueHighLow.ToFont
                .defaultValue = defaultCashStyles.fontValueHighLow.ToFont
                .foreColor = mWorkspace.styles.cashCntrl.fontValueHighLow.foreColor.ToColor
                .defaultForeColor = defaultCashStyles.fontValueHighLow.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf CashControl_FontHighLowValue_OnSave
            ' Adds the cash-control node under the styles root. CreateStyles calls this third,
            ' after the window and grid panels.
            .AddNewNode(mStyles.Nodes, "title.cash.control")
        End With
    End Sub

    ''' <summary>
    ''' The cash font handlers each copy the font first and then its colour, from the two values the
    ''' item carries.
    ''' </summary>
    Public Sub CashControl_FontTitle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontTitle.SetFrom(sender.value)
        mWorkspace.styles.cashCntrl.fontTitle.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub CashControl_FontLabelBidAsk_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontLabelBidAsk.SetFrom(sender.value)
        mWorkspace.styles.cashCntrl.fontLabelBidAsk.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub CashControl_FontBidAskValue_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontValueBidAsk.SetFrom(sender.value)
        mWorkspace.styles.cashCntrl.fontValueBidAsk.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub CashControl_FontPips_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontPipts.SetFrom(sender.value)
        mWorkspace.styles.cashCntrl.fontPipts.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub CashControl_FontHighLowLabel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontLabelHighLow.SetFrom(sender.value)
        mWorkspace.styles.cashCntrl.fontLabelHighLow.foreColor.SetFrom(sender.foreColor)
    End Sub


    Public Sub CashControl_FontHighLowValue_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontValueHighLow.SetFrom(sender.value)
        mWorkspace.styles.cashCntrl.fontValueHighLow.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' The cash colour handlers each copy one Color into the style member the item was initialised
    ''' from. The pairing must stay one to one, or a save would write one setting into another.
    ''' </summary>
    Public Sub CashControl_BackColorTitle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorTitle.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_BackColorLabelBidAsk_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorLabelBidAsk.SetFrom(sender.value)
    End Sub


    Public Sub CashControl_QuoteButtonBackColorTopGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonTop.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_QuoteButtonBackColorBottomGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonBottom.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_OptionQuoteControlAboveTheMoneyBackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.optionAboveTheMoneyBackground.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_OptionQuoteControlBelowTheMoneyBackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.optionBelowTheMoneyBackground.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_InvalidBidAskForeground_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.optionInvalidBidAskForeground.SetFrom(sender.value)
    End Sub


    ''' <summary>
    ''' Saves into backColorPips2, the member read for the pips-bottom item.
    ''' </summary>
    Public Sub CashControl_BackColorPips2_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorPips2.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_BackColorLabelHighLow_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorLabelHighLow.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Saves into backColorValueHighColor, the member the high/low value item was built from.
    ''' </summary>
    Public Sub CashControl_BackColorValueHighLow_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorValueHighColor.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_QuoteButtonRfsTopBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsTop.SetFrom(sender.value)
    End Sub


    Public Sub CashControl_QuoteButtonRfsBottomBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsBottom.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_QuoteButtonPayMainTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.foreColorPayMainText.SetFrom(sender.value)
    End Sub

    Public Sub CashControl_QuoteButtonReceiveMainTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.foreColorReceiveMainText.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Builds the grid panel: even and odd row gradients, three header gradient stops, header and
    ''' row fonts, three mouse-over highlight stops, the ATM row colour and the empty-area back
    ''' colour. Defaults come from a Reset PTGridStyle.
    ''' </summary>
    Private Sub CreateGridStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        ' As in the other panels, a freshly reset style object supplies defaults, so the defaults
        ' do not depend on the saved workspace.
        Dim defaultGridStyles As New PTGridStyle
        defaultGridStyles.Reset()

        With prefPanel
            'Grid Style
            item = .AddNewItem("lbl.grid.style.backcolor.even.row.top")
            With item
                .value = mWorkspace.styles.grid.backColorEvenRowTop.ToColor
                .defaultValue = defaultGridStyles.backColorEvenRowTop.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorEvenRowTop_OnSave

            item = .AddNewItem("lbl.grid.style.backcolor.even.row.bottom")
            With item
                .value = mWorkspace.styles.grid.backColorEvenRowBottom.ToColor
                .defaultValue = defaultGridStyles.backColorEvenRowBottom.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorEvenRowBottom_OnSave

            item = .AddNewItem("lbl.grid.style.backcolor.odd.row.top")
            With item
                .value = mWorkspace.styles.grid.backColorOddRowTop.ToColor
                .defaultValue = defaultGridStyles.backColorOddRowTop.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorOddRowTop_OnSave

            item = .AddNewItem("lbl.grid.style.backcolor.odd.row.bottom")
            With item
                .value = mWorkspace.styles.grid.backColorOddRowBottom.ToColor
                .defaultValue = defaultGridStyles.backColorOddRowBottom.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorOddRowBottom_OnSave

            ' The header gradient items are listed top, center and bottom. Their save handlers
            ' appear in a different order in the code, but each still targets the matching member.
            item = .AddNewItem("lbl.grid.style.backcolor.header.top") '"Header GradientTop:()"
            With item
                .value = mWorkspace.styles.grid.backColorHeaderTop.ToColor
                .defaultValue = defaultGridStyles.backColorHeaderTop.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorHeaderTop_OnSave

            item = .AddNewItem("lbl.grid.style.backcolor.header.center") 'Header GradientCenter:()"
            With item
                .value = mWorkspace.styles.grid.backColorHeaderMiddle.ToColor
                .defaultValue = defaultGridStyles.backColorHeaderMiddle.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorHeaderMiddle_OnSave

            item = .AddNewItem("lbl.grid.style.backcolor.header.bottom") '"Header GradientBottom:()"
            With item
                .value = mWorkspace.styles.grid.backColorHeaderBottom.ToColor
                .defaultValue = defaultGridStyles.backColorHeaderBottom.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColorHeaderBottom_OnSave

            ' Both grid font items carry a fore colour. Their handlers write the font and then the
            ' colour.
            item = .AddNewItem("lbl.grid.style.font.header") '"Header Font:()"
            With item
                .value = mWorkspace.styles.grid.fontHeader.ToFont
                .defaultValue = defaultGridStyles.fontHeader.ToFont
                .foreColor = mWorkspace.styles.grid.fontHeader.foreColor.ToColor
                .defaultForeColor = defaultGridStyles.fontHeader.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_FontHeader_OnSave

            item = .AddNewItem("lbl.grid.style.font.row") '"Row Font:()
            With item
                .value = mWorkspace.styles.grid.fontRow.ToFont
                .defaultValue = defaultGridStyles.fontRow.ToFont
                .foreColor = mWorkspace.styles.grid.fontRow.foreColor.ToColor
                .defaultForeColor = defaultGridStyles.fontRow.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_FontRow_OnSave

            item = .AddNewItem("lbl.grid.style.row.highlight.color.top")
            With item
                .value = mWorkspace.styles.grid.mouseOverHighlightColorTop.ToColor
                .defaultValue = defaultGridStyles.mouseOverHighlightColorTop.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_HighlightColorTop_OnSave

            item = .AddNewItem("lbl.grid.style.row.highlight.color.center")
            With item
                .value = mWorkspace.styles.grid.mouseOverHighlightColorMiddle.ToColor
                .defaultValue = defaultGridStyles.mouseOverHighlightColorMiddle.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_HighlightColorMiddle_OnSave

            item = .AddNewItem("lbl.grid.style.row.highlight.color.bottom")
            With item
                .value = mWorkspace.styles.grid.mouseOverHighlightColorBottom.ToColor
                .defaultValue = defaultGridStyles.mouseOverHighlightColorBottom.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_HighlightColorBottom_OnSave

            item = .AddNewItem("lbl.grid.style.atm.row.color") 'ATM Row:
            With item
                .value = mWorkspace.styles.grid.ATMRowColor.ToColor
                .defaultValue = defaultGridStyles.ATMRowColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_ATMRowColor_OnSave

            ' Reuses the same label key as the window back colour but edits the grid's
            ' backColorEmpty, which GridControl_BackColor_OnSave writes back.
            item = .AddNewItem("lbl.backcolor")
            With item
                .value = mWorkspace.styles.grid.backColorEmpty.ToColor
                .defaultValue = defaultGridStyles.backColorEmpty.ToColor
            End With
            AddHandler item.OnSave, AddressOf GridControl_BackColor_OnSave
            ' The grid node is added second under the styles root.
            .AddNewNode(mStyles.Nodes, "title.style.grid")
        End With
    End Sub

    ''' <summary>
    ''' The grid colour handlers below each copy sender.value into one grid style member via
    ''' SetFrom.
    ''' </summary>
    Public Sub GridControl_BackColorEvenRowTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorEvenRowTop.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_BackColorEvenRowBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorEvenRowBottom.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_BackColorOddRowTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorOddRowTop.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_BackColorOddRowBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorOddRowBottom.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_BackColorHeaderMiddle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorHeaderMiddle.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_BackColorHeaderBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorHeaderBottom.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_BackColorHeaderTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorHeaderTop.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Header font: the Font and its foreColor are stored separately, so both calls are needed.
    ''' </summary>
    Public Sub GridControl_FontHeader_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.fontHeader.SetFrom(sender.value)
        mWorkspace.styles.grid.fontHeader.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub GridControl_FontRow_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.fontRow.SetFrom(sender.value)
        mWorkspace.styles.grid.fontRow.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub GridControl_HighlightColorTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.mouseOverHighlightColorTop.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_HighlightColorMiddle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.mouseOverHighlightColorMiddle.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_HighlightColorBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.mouseOverHighlightColorBottom.SetFrom(sender.value)
    End Sub

    Public Sub GridControl_ATMRowColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.ATMRowColor.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Saves the empty-area colour, not a row colour, despite the generic label.
    ''' </summary>
    Public Sub GridControl_BackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorEmpty.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Builds the price-change panel: increase and decrease fore colours, a colour swap duration,
    ''' and a flash mode chooser. The chooser is a FlashModePanel control held in the item's value,
    ''' and the chosen mode lives in mTempPriceChangeFlashMode.
    ''' </summary>
    Private Sub CreatePriceChangeStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        ' Only the two colour items take their defaults from this reset instance. The duration
        ' default is a literal below.
        Dim defaultPriceChangeStyles As New PTPriceChangeStyle
        defaultPriceChangeStyles.Reset()

        With prefPanel
            'Price Change Style
            item = .AddNewItem("lbl.price.change.increase.fore.color")
            With item
                .value = mWorkspace.styles.priceChange.foreColorPriceIncreased.ToColor
                .defaultValue = defaultPriceChangeStyles.foreColorPriceIncreased.ToColor
            End With
            AddHandler item.OnSave, AddressOf PriceChange_ForeColorIncrease_OnSave

            item = .AddNewItem("lbl.price.change.decrease.fore.color")
            With item
                .value = mWorkspace.styles.priceChange.foreColorPriceDecreased.ToColor
                .defaultValue = defaultPriceChangeStyles.foreColorPriceDecreased.ToColor
            End With
            AddHandler item.OnSave, AddressOf PriceChange_ForeColorDecrease_OnSave

            ' The duration default is the literal 25, not a member of defaultPriceChangeStyles.
            item = .AddNewItem("lbl.price.change.color.swap.duration")
            With item
                .value = mWorkspace.styles.priceChange.colorSwapDuration
                .defaultValue = 25
            End With
            AddHandler item.OnSave, AddressOf PriceChange_ColorSwapDuration_OnSave

            'NOTE: We need this variable as implicit saving will overwrite value in Main#configuration object
            'thus preventing Apply button enable logic to work correctly.
            item = .AddNewItem("lbl.price.change.select.flash.mode")
            ' The temp field must be seeded before any click can compare against it, so it is set
            ' from the workspace before the chooser is created.
            mTempPriceChangeFlashMode = mWorkspace.styles.priceChange.flashMode
            ' The item's value is the chooser control itself, not a mode. That is why
            ' PriceChange_FlashMode_OnSave ignores sender.value and reads the temp field.
            Dim flashMode As New FlashModePanel
            AddHandler flashMode.ModeChanged, AddressOf PriceChange_FlashModeButton_Click
            item.value = flashMode
            AddHandler item.OnSave, AddressOf PriceChange_FlashMode_OnSave

            ' The FlashMode setter only sets a radio button's Checked state and does not raise
            ' ModeChanged, so setting the initial mode here does not enable Apply.
            flashMode.FlashMode = mWorkspace.styles.priceChange.flashMode

            .AddNewNode(mStyles.Nodes, "title.style.price.change")
        End With
    End Sub

    ''' <summary>
    ''' The two colour handlers copy the item's Color into the priceChange members the items were
    ''' read from.
    ''' </summary>
    Public Sub PriceChange_ForeColorIncrease_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.foreColorPriceIncreased.SetFrom(sender.value)
    End Sub

    Public Sub PriceChange_ForeColorDecrease_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.foreColorPriceDecreased.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Assigned late-bound from the item's value, with no conversion or range check here.
    ''' </summary>
    Public Sub PriceChange_ColorSwapDuration_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.colorSwapDuration = sender.value
    End Sub

    ''' <summary>
    ''' Starts as Background but is overwritten from the workspace in CreatePriceChangeStyle before
    ''' the chooser can raise ModeChanged.
    ''' </summary>
    Private mTempPriceChangeFlashMode As PTPriceChangeStyle.FlashModes = PTPriceChangeStyle.FlashModes.Background

    ''' <summary>
    ''' Commits the mode the user picked, tracked in the temp field by
    ''' PriceChange_FlashModeButton_Click.
    ''' </summary>
    Public Sub PriceChange_FlashMode_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.flashMode = mTempPriceChangeFlashMode
    End Sub

    ''' <summary>
    ''' Called through FlashModePanel.ModeChanged. It enables Apply only when the mode actually
    ''' differs. For example, with the temp value at Background, clicking Background returns without
    ''' change, while clicking Off stores Off and enables Apply.
    ''' </summary>
    Public Sub PriceChange_FlashModeButton_Click(sender As Object, e As EventArgs)
        Dim modePanel As FlashModePanel = CType(sender, FlashModePanel)
        Dim inputMode As PTPriceChangeStyle.FlashModes = modePanel.FlashMode

        If mTempPriceChangeFlashMode = inputMode Then Return 'Tabbing ignores click event, if focus is already there.

        mTempPriceChangeFlashMode = inputMode
        ButtonApply.Enabled = True
    End Sub

    ''' <summary>
    ''' A panel of three auto-sized radio buttons (Off, Background, Foreground). FlashMode holds the
    ''' chosen mode, and ModeChanged is raised only for user clicks, never from the property setter.
    ''' </summary>
    Public Class FlashModePanel
        Inherits PTXtraPanel

        ''' <summary>
        ''' Backing field for FlashMode. Both the property setter and the click handler write it.
        ''' </summary>
        Private m_flashMode As PTPriceChangeStyle.FlashModes

        ' events
        Public Event ModeChanged As EventHandler

        'Combined controls
        WithEvents flashOffSelectButton As RadioButton
        ''' <summary>
        ''' WithEvents is what lets RadioButton_Click attach to these buttons through its Handles
        ''' clause.
        ''' </summary>
        WithEvents backgroundFlashSelectButton As RadioButton
        WithEvents foregroundFlashSelectButton As RadioButton

        ''' <summary>
        ''' The buttons are created in InitializeComponent with Name values that RadioButton_Click
        ''' maps back to modes, and with string keys in Tag that UpdateButtonText resolves.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            SuspendLayout()
            AutoSize = True

            flashOffSelectButton = New RadioButton
            With flashOffSelectButton
                .Name = "Off"
                .Tag = "action.off.titlecase"
                .AutoSize = True
            End With

            backgroundFlashSelectButton = New RadioButton
            With backgroundFlashSelectButton
                .Name = "Background"
                .Tag = "lbl.background.titlecase"
                .AutoSize = True
            End With

            foregroundFlashSelectButton = New RadioButton
            With foregroundFlashSelectButton
                .Name = "Foreground"
                .Tag = "lbl.foreground.titlecase"
                .AutoSize = True
            End With

            Controls.Add(flashOffSelectButton)
            Controls.Add(backgroundFlashSelectButton)
            Controls.Add(foregroundFlashSelectButton)

            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Programmatic setter: it stores the mode and checks the matching button. Any value other
        ''' than Off or Background checks the Foreground button.
        ''' </summary>
        Public Property FlashMode As PTPriceChangeStyle.FlashModes
            Get
                Return m_flashMode
            End Get
            Set(value As PTPriceChangeStyle.FlashModes)
                m_flashMode = value
                Select Case value
                    Case PTPriceChangeStyle.FlashModes.Off
                        flashOffSelectButton.Checked = True
                    Case PTPriceChangeStyle.FlashModes.Background
                        backgroundFlashSelectButton.Checked = True
                    Case Else
                        foregroundFlashSelectButton.Checked = True
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Text comes from each button's Tag key. Because the buttons are AutoSize, their widths
        ''' follow the new text, so they are re-laid out left to right with a 5 pixel gap. For
        ''' example, Off at Left 0 and 40 wide places Background at 45; if that is 80 wide,
        ''' Foreground goes to 130.
        ''' </summary>
        Public Sub UpdateButtonText(stringTable As PTStrings)
            flashOffSelectButton.Text = stringTable.GetValue(flashOffSelectButton.Tag)
            backgroundFlashSelectButton.Text = stringTable.GetValue(backgroundFlashSelectButton.Tag)
            foregroundFlashSelectButton.Text = stringTable.GetValue(foregroundFlashSelectButton.Tag)

            'Reposition seond radiobutton
            backgroundFlashSelectButton.Left = flashOffSelectButton.Left + 5 + flashOffSelectButton.Width

            'Reposition third radiobutton
            foregroundFlashSelectButton.Left = backgroundFlashSelectButton.Left + 5 + backgroundFlashSelectButton.Width

        End Sub

        ''' <summary>
        ''' Overridable hook that raises ModeChanged with this panel as the sender.
        ''' PriceChange_FlashModeButton_Click casts the sender back to FlashModePanel.
        ''' </summary>
        Protected Overridable Sub OnModeChanged(ByVal e As EventArgs)
            RaiseEvent ModeChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Maps the clicked button's Name to a mode. Any name other than "Off" or "Background"
        ''' means Foreground, so renaming a button in InitializeComponent changes the result.
        ''' </summary>
        Private Sub RadioButton_Click(sender As Object, e As EventArgs) Handles flashOffSelectButton.Click, backgroundFlashSelectButton.Click, foregroundFlashSelectButton.Click
            Dim inputMode As PTPriceChangeStyle.FlashModes
            Select Case CType(sender, RadioButton).Name
                Case "Off"
                    inputMode = PTPriceChangeStyle.FlashModes.Off
                Case "Background"
                    inputMode = PTPriceChangeStyle.FlashModes.Background
                Case Else
                    inputMode = PTPriceChangeStyle.FlashModes.Foreground
            End Select

            ' The radio button has already updated its own Checked state, so only the field is set
            ' before notifying listeners.
            m_flashMode = inputMode
            OnModeChanged(e)
        End Sub

    End Class


    ''' <summary>
    ''' Builds the accounts panel: fore colours for the minimum and maintenance margin levels and a
    ''' flag for showing the margin percent as utilization. Colour defaults come from a Reset
    ''' PTMarginLevelStyle.
    ''' </summary>
    Private Sub CreateMarginLevelStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        Dim defaultMarginLevelStyles As New PTMarginLevelStyle
        defaultMarginLevelStyles.Reset()

        With prefPanel
            item = .AddNewItem("lbl.margin.level.fore.color.minimum")
            With item
                .value = mWorkspace.styles.marginLevel.foreColorMinimum.ToColor
                .defaultValue = defaultMarginLevelStyles.foreColorMinimum.ToColor
            End With
            AddHandler item.OnSave, AddressOf MarginLevel_ForeColorMinimum_OnSave

            item = .AddNewItem("lbl.margin.level.fore.color.maintenance")
            With item
                .value = mWorkspace.styles.marginLevel.foreColorMaintenance.ToColor
                .defaultValue = defaultMarginLevelStyles.foreColorMaintenance.ToColor
            End With
            AddHandler item.OnSave, AddressOf MarginLevel_ForeColorMaintenance_OnSave

            ' A boolean item with a literal False default. Its handler converts the value with
            ' CBool.
            item = .AddNewItem("lbl.account.summary.show.margin.percent.as.margin.utilization.titlecase")
            With item
                .value = mWorkspace.styles.marginLevel.showMarginUtilization
                .defaultValue = False
            End With
            AddHandler item.OnSave, AddressOf MarginLevel_ShowMarginUtilization_OnSave
            ' This group is filed under the accounts title key, though its values live in
            ' styles.marginLevel.
            .AddNewNode(mStyles.Nodes, "title.accounts")
        End With
    End Sub


    ''' <summary>
    ''' The two margin colour handlers copy the item's Color into the matching marginLevel member.
    ''' </summary>
    Public Sub MarginLevel_ForeColorMinimum_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.marginLevel.foreColorMinimum.SetFrom(sender.value)
    End Sub

    Public Sub MarginLevel_ForeColorMaintenance_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.marginLevel.foreColorMaintenance.SetFrom(sender.value)
    End Sub

    Public Sub MarginLevel_ShowMarginUtilization_OnSave(ByRef sender As PTPreferenceItem)
        ' CBool converts the late-bound item value before it is stored in the boolean style
        ' member.
        mWorkspace.styles.marginLevel.showMarginUtilization = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' Builds the order-form panel: ticket, panel, text and border colours, a label font, and four
    ''' boolean display options. Defaults come from a Reset PTWindowOrderStyle where they are set.
    ''' </summary>
    Private Sub CreateOrderFormStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        Dim defaultOrderFormStyles As New PTWindowOrderStyle
        defaultOrderFormStyles.Reset()

        With prefPanel
            ' The open and close ticket colours are each a top and bottom gradient pair, saved by
            ' four separate handlers.
            item = .AddNewItem("lbl.order.form.open.back.top.gradient.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorOpenTicketTopGradientColor.ToColor
                .defaultValue = defaultOrderFormStyles.backColorOpenTicketTopGradientColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_BackColorOpenTopGradient_OnSave

            item = .AddNewItem("lbl.order.form.open.back.bottom.gradient.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorOpenTicketBottomGradientColor.ToColor
                .defaultValue = defaultOrderFormStyles.backColorOpenTicketBottomGradientColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_BackColorOpenBottomGradient_OnSave

            item = .AddNewItem("lbl.order.form.close.back.top.gradient.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorCloseTicketTopGradientColor.ToColor
                .defaultValue = defaultOrderFormStyles.backColorCloseTicketTopGradientColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_BackColorCloseTopGradient_OnSave

            item = .AddNewItem("lbl.order.form.close.back.bottom.gradient.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorCloseTicketBottomGradientColor.ToColor
                .defaultValue = defaultOrderFormStyles.backColorCloseTicketBottomGradientColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_BackColorCloseBottomGradient_OnSave

            item = .AddNewItem("lbl.order.form.cost.summary.panel.back.color")
            With item
                .value = mWorkspace.styles.orderForm.costSummaryPanelBackgroundColor.ToColor
                .defaultValue = defaultOrderFormStyles.costSummaryPanelBackgroundColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_BackColorCostSummaryPanel_OnSave

            ' From here through the tab panel border, items are given only their current value,
            ' without a defaultValue.
            item = .AddNewItem("lbl.order.form.main.label.color")
            With item
                .value = mWorkspace.styles.orderForm.foreColorMainLabelText.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_MainLabelTextColor_OnSave

            item = .AddNewItem("lbl.order.form.leg.analytics.color")
            With item
                .value = mWorkspace.styles.orderForm.foreColorLegAnalyticsText.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_LegAnalyticsTextColor_OnSave

            item = .AddNewItem("lbl.order.form.control.back.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorOrderControls.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_ControlBackgroundColor_OnSave

            item = .AddNewItem("lbl.order.form.data.border")
            With item
                .value = mWorkspace.styles.orderForm.backColorDataDisplayBorder.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_DataDisplayBorder_OnSave

            item = .AddNewItem("lbl.order.form.data.back.top.gradient.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorDataDisplayTopGradientColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_DataDisplayTopBackgroundColor_OnSave

            item = .AddNewItem("lbl.order.form.data.back.bottom.gradient.color")
            With item
                .value = mWorkspace.styles.orderForm.backColorDataDisplayBottomGradientColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_DataDisplayBottomBackgroundColor_OnSave

            item = .AddNewItem("lbl.order.form.data.fore.color")
            With item
                .value = mWorkspace.styles.orderForm.foreColorDataDisplayText.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_DataDisplayTextColor_OnSave

            item = .AddNewItem("lbl.order.form.group.box.border")
            With item
                .value = mWorkspace.styles.orderForm.backColorGroupBoxBorder.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_GroupBoxBorder_OnSave

            item = .AddNewItem("lbl.order.form.outer.border")
            With item
                .value = mWorkspace.styles.orderForm.backColorOuterBorder.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_OuterControlBorder_OnSave

            item = .AddNewItem("lbl.order.form.tab.panel.border")
            With item
                .value = mWorkspace.styles.orderForm.backColorTabPanelBorder.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_TabPanelBorder_OnSave

            ' The label font carries a fore colour, and OrderForm_FontLabel_OnSave writes both.
            item = .AddNewItem("lbl.order.form.font.label.titlecase")
            With item
                .value = mWorkspace.styles.orderForm.fontLabel.ToFont
                .defaultValue = defaultOrderFormStyles.fontLabel.ToFont
                .foreColor = mWorkspace.styles.orderForm.fontLabel.foreColor.ToColor
                .defaultForeColor = defaultOrderFormStyles.fontLabel.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf OrderForm_FontLabel_OnSave

            ' The four order-form flags use literal defaults: only showCommission defaults to
            ' True. Their handlers convert with CBool.
            item = .AddNewItem("lbl.order.form.show.dotted.line.titlecase")
            With item
                .value = mWorkspace.styles.orderForm.showDottedLine
                .defaultValue = False
            End With
            AddHandler item.OnSave, AddressOf OrderForm_ShowDottedLine_OnSave

            item = .AddNewItem("lbl.order.form.show.commission.titlecase")
            With item
                .value = mWorkspace.styles.orderForm.showCommission
                .defaultValue = True
            End With
            AddHandler item.OnSave, AddressOf OrderForm_ShowCommission_OnSave

            item = .AddNewItem("lbl.order.form.show.margin.implication.titlecase")
            With item
                .value = mWorkspace.styles.orderForm.showTradingImplications
                .defaultValue = False
            End With
            AddHandler item.OnSave, AddressOf OrderForm_ShowTradingImplications_OnSave

            item = .AddNewItem("lbl.order.form.use.pips.style.for.sell.buy.buttons.titlecase")
            With item
                .value = mWorkspace.styles.orderForm.usePipsStyleForSellBuyButtons
                .defaultValue = False
            End With
            AddHandler item.OnSave, AddressOf OrderForm_UsePiptsStyleForSellBuyButtons_OnSave
            ' The order-form node is added under the styles root after the accounts node.
            .AddNewNode(mStyles.Nodes, "title.order.form")
        End With
    End Sub

    ''' <summary>
    ''' The order-form colour handlers below each copy sender.value into the orderForm member the
    ''' item was built from.
    ''' </summary>
    Public Sub OrderForm_BackColorOpenTopGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOpenTicketTopGradientColor.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_BackColorOpenBottomGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOpenTicketBottomGradientColor.SetFrom(sender.value)
    End Sub


    Public Sub OrderForm_BackColorCloseTopGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorCloseTicketTopGradientColor.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_BackColorCloseBottomGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorCloseTicketBottomGradientColor.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_BackColorCostSummaryPanel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.costSummaryPanelBackgroundColor.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_MainLabelTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.foreColorMainLabelText.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_LegAnalyticsTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.foreColorLegAnalyticsText.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_ControlBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOrderControls.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_DataDisplayBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorDataDisplayBorder.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_DataDisplayTopBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorDataDisplayTopGradientColor.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_DataDisplayBottomBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorDataDisplayBottomGradientColor.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_DataDisplayTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.foreColorDataDisplayText.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_GroupBoxBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorGroupBoxBorder.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_OuterControlBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOuterBorder.SetFrom(sender.value)
    End Sub

    Public Sub OrderForm_TabPanelBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorTabPanelBorder.SetFrom(sender.value)
    End Sub

    ''' <summary>
    ''' Font first, then its fore colour, matching the two values the item carries.
    ''' </summary>
    Public Sub OrderForm_FontLabel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.fontLabel.SetFrom(sender.value)
        mWorkspace.styles.orderForm.fontLabel.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' The boolean order-form handlers are private and convert the late-bound value with CBool
    ''' before storing it.
    ''' </summary>
    Private Sub OrderForm_ShowDottedLine_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.showDottedLine = CBool(sender.value)
    End Sub

    Private Sub OrderForm_ShowCommission_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.showCommission = CBool(sender.value)
    End Sub

    Private Sub OrderForm_ShowTradingImplications_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.showTradingImplications = CBool(sender.value)
    End Sub

    Private Sub OrderForm_UsePiptsStyleForSellBuyButtons_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.usePipsStyleForSellBuyButtons = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' Builds the tabs panel: back colours and fonts for selected and unselected tabs, with
    ''' defaults from a Reset PTTabStyle.
    ''' </summary>
    Private Sub CreateTabStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        Dim defaulttabStyles As New PTTabStyle
        defaulttabStyles.Reset()

        With prefPanel
            'Tab Style
            item = .AddNewItem("lbl.tab.style.backcolor.unselected.tab")
            With item
                .value = mWorkspace.styles.tabStyle.backColorUnselectedTab.ToColor
                .defaultValue = defaulttabStyles.backColorUnselectedTab.ToColor
            End With
            AddHandler item.OnSave, AddressOf TabStyle_BackColorUnselectedTab_OnSave

            item = .AddNewItem("lbl.tab.style.backcolor.selected.tab")
            With item
                .value = mWorkspace.styles.tabStyle.backColorSelectedTab.ToColor
                .defaultValue = defaulttabStyles.backColorSelectedTab.ToColor
            End With
            AddHandler item.OnSave, AddressOf TabStyle_BackColorSelectedTab_OnSave

            ' Both tab font items set foreColor and defaultForeColor, and their handlers write the
            ' colour after the font.
            item = .AddNewItem("lbl.tab.style.font.unselected.tab")
            With item
                .value = mWorkspace.styles.tabStyle.fontUnselectedTab.ToFont
                .defaultValue = defaulttabStyles.fontUnselectedTab.ToFont
                .foreColor = mWorkspace.styles.tabStyle.fontUnselectedTab.foreColor.ToColor
                .defaultForeColor = defaulttabStyles.fontUnselectedTab.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf TabStyle_FontUnSelectedTab_OnSave

            item = .AddNewItem("lbl.tab.style.font.selected.tab")
            With item
                .value = mWorkspace.styles.tabStyle.fontSelectedTab.ToFont
                .defaultValue = defaulttabStyles.fontSelectedTab.ToFont
                .foreColor = mWorkspace.styles.tabStyle.fontSelectedTab.foreColor.ToColor
                .defaultForeColor = defaulttabStyles.fontSelectedTab.foreColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf TabStyle_FontSelectedTab_OnSave
            ' Registered under the tabs title key below the styles root.
            .AddNewNode(mStyles.Nodes, "title.tabs")
        End With
    End Sub

    ''' <summary>
    ''' The tab handlers copy the item values into tabStyle. The font handlers also copy the fore
    ''' colour.
    ''' </summary>
    Public Sub TabStyle_BackColorUnselectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.backColorUnselectedTab.SetFrom(sender.value)
    End Sub

    Public Sub TabStyle_BackColorSelectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.backColorSelectedTab.SetFrom(sender.value)
    End Sub

    Public Sub TabStyle_FontUnSelectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.fontUnselectedTab.SetFrom(sender.value)
        mWorkspace.styles.tabStyle.fontUnselectedTab.foreColor.SetFrom(sender.foreColor)
    End Sub

    Public Sub TabStyle_FontSelectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.fontSelectedTab.SetFrom(sender.value)
        mWorkspace.styles.tabStyle.fontSelectedTab.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' Builds the new-transaction panel: a fore colour, bold and italic flags, a display period, a
    ''' play-audio flag, and an audio file item with play and stop buttons. CreateStyles only builds
    ''' it when the deal feed toolbar is visible.
    ''' </summary>
    Private Sub CreateNewTransactionStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        Dim defaultTransactionStyles As New PTNewTransactionStyle
        defaultTransactionStyles.Reset()

        With prefPanel
            'transaction style
            item = .AddNewItem("lbl.new.trans.font.color")
            With item
                .value = mWorkspace.styles.newTransaction.fontForeColor.ToColor
                .defaultValue = defaultTransactionStyles.fontForeColor.ToColor
                ' The colour item also gets defaultForeColor, set to the same default colour as
                ' defaultValue.
                .defaultForeColor = defaultTransactionStyles.fontForeColor.ToColor
            End With
            AddHandler item.OnSave, AddressOf NewTransaction_ForegroundColor_OnSave

            item = .AddNewItem("lbl.new.trans.font.bold")
            With item
                .value = mWorkspace.styles.newTransaction.bold
                .defaultValue = defaultTransactionStyles.bold
            End With
            AddHandler item.OnSave, AddressOf NewTransaction_Bold_OnSave

            item = .AddNewItem("lbl.new.trans.font.italic")
            With item
                .value = mWorkspace.styles.newTransaction.italic
                .defaultValue = defaultTransactionStyles.italic
            End With
            AddHandler item.OnSave, AddressOf NewTransaction_Italic_OnSave

            item = .AddNewItem("lbl.new.trans.period.in.sed")
            With item
                .value = mWorkspace.styles.newTransaction.displayPeriodInSec
                ' The default is copied from the current value, not from defaultTransactionStyles.
                ' The same is done for playAudio and audioFile below.
                .defaultValue = .value
            End With
            AddHandler item.OnSave, AddressOf NewTransaction_DisplayPeriod_OnSave

            item = .AddNewItem("lbl.new.trans.play.audio") 'Play on new transaction
            With item
                .value = mWorkspace.styles.newTransaction.playAudio
                .defaultValue = .value
            End With
            AddHandler item.OnSave, AddressOf NewTransaction_PlayAudio_OnSave

            item = .AddNewItem("lbl.new.trans.audio.file")
            With item
                .value = mWorkspace.styles.newTransaction.audioFile
                .defaultValue = .value
                ' A file item: the filter text is localized and browsing starts in the configured
                ' sounds folder. NewTransaction_AudioFile_OnSave later reduces paths inside that
                ' folder to bare file names.
                .isFile = True
                .fileFilter = mStrings.GetValue("other.filter.open.audio.file")
                .defaultFolder = Main.Main.config.soundsFolder
            End With
            AddHandler item.OnSave, AddressOf NewTransaction_AudioFile_OnSave

            ' The play button gets the window button style and image 0 from ImageList16. Setting
            ' Width to Height makes it square.
            Dim audioButton As New SimpleButton
            Main.Main.ApplySimpleButtonStyle(audioButton, Main.Main.workspace.styles.window)


            item.extraControls.Add(audioButton)

            With audioButton
                .Name = "Play-Audio"
                .Image = ImageList16.Images(0)
                .Width = .Height
                ToolTip.SetToolTip(audioButton, mStrings.GetValue("ttip.button.play.audio"))

                ' Play reads the file from the item found in the button's Tag.
                AddHandler .Click, AddressOf NewTransaction_PlayAudio_Play
            End With

            ' The variable is reused for the second button. The first button stays reachable
            ' through item.extraControls.
            audioButton = New SimpleButton
            Main.Main.ApplySimpleButtonStyle(audioButton, Main.Main.workspace.styles.window)


            item.extraControls.Add(audioButton)

            With audioButton
                .Name = "Stop-Play"
                .Image = ImageList16.Images(1)
                .Width = .Height
                ToolTip.SetToolTip(audioButton, mStrings.GetValue("ttip.button.stop.audio"))

                ' Stop calls StopLoop on the shared mWaveFile, ending whatever the play buttons
                ' started.
                AddHandler .Click, AddressOf NewTransaction_PlayAudio_Stop
            End With
            ' Added under the styles root only when this method runs, so a Reload can drop or add
            ' this node depending on the toolbar's visibility.
            .AddNewNode(mStyles.Nodes, "title.deal.feed.new.transaction")
        End With
    End Sub

    ''' <summary>
    ''' Only the colour is saved. The defaultForeColor given to the item is not written anywhere in
    ''' this handler.
    ''' </summary>
    Public Sub NewTransaction_ForegroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.fontForeColor.SetFrom(sender.value)
    End Sub


    ''' <summary>
    ''' The period is assigned late-bound with no conversion or range check.
    ''' </summary>
    Private Sub NewTransaction_DisplayPeriod_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.displayPeriodInSec = sender.value
    End Sub

    Private Sub NewTransaction_PlayAudio_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.playAudio = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' One player shared by the play and stop buttons of both the new-transaction and price-alert
    ''' panels, so a stop button ends playback started from either panel.
    ''' </summary>
    Private mWaveFile As New PTWaveFile

    ''' <summary>
    ''' Plays the file from the PTPreferenceItem stored in the button's Tag. It does nothing when
    ''' the item is missing or its value is not a String, and it reports any exception through
    ''' mMsgBox instead of letting it escape the click.
    ''' </summary>
    Private Sub NewTransaction_PlayAudio_Play(sender As Object, e As System.EventArgs)
        Try
            ' CType throws if the sender is not a SimpleButton. The Catch below turns that into an
            ' error message, and the Nothing test covers only a null sender.
            Dim audioButton As SimpleButton = CType(sender, SimpleButton)

            If audioButton Is Nothing Then Exit Sub

            Dim item As PTPreferenceItem = audioButton.Tag

            If (item Is Nothing) Then Exit Sub

            If (item.value Is Nothing) Then Exit Sub

            If Not TypeOf (item.value) Is String Then Exit Sub

            ' After a save, value may be a bare file name, because NewTransaction_AudioFile_OnSave
            ' strips the folder for files inside the sounds folder.
            mWaveFile.Play(item.value)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors from StopLoop are shown to the user rather than raised.
    ''' </summary>
    Private Sub NewTransaction_PlayAudio_Stop(sender As Object, e As System.EventArgs)
        Try
            mWaveFile.StopLoop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Normalizes the chosen audio path before storing it. A null or empty value becomes the cClear
    ''' constant. A file inside the item's default folder is reduced to its name, while a file
    ''' elsewhere keeps its full path. For example, a file named ding.wav inside the sounds folder
    ''' is stored as "ding.wav".
    ''' </summary>
    Private Sub NewTransaction_AudioFile_OnSave(ByRef sender As PTPreferenceItem)
        Dim file As String = sender.value

        If String.IsNullOrEmpty(file) Then
            Const cClear As String = ""
            file = cClear
        Else
            ' The empty Then branch keeps paths outside the sounds folder as chosen. Only the Else
            ' branch shortens the value.
            If Not Main.Main.FileContainedInFolder(file, sender.defaultFolder) Then
                'Allow ppl to select any file
            Else
                file = IO.Path.GetFileName(file)
            End If
        End If

        mWorkspace.styles.newTransaction.audioFile = file
        ' Writes the normalized form back into the item, so the item and the workspace hold the
        ' same string after the save.
        sender.value = file
    End Sub


    ''' <summary>
    ''' Bold and italic are assigned late-bound from the item values without CBool, unlike the
    ''' play-audio flag.
    ''' </summary>
    Private Sub NewTransaction_Bold_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.bold = sender.value
    End Sub

    Private Sub NewTransaction_Italic_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.italic = sender.value
    End Sub

    ''' <summary>
    ''' Builds the alerts panel: a play-audio flag and an audio file item with play and stop
    ''' buttons, set up in the same way as the new-transaction audio items.
    ''' </summary>
    Private Sub CreatePriceAlertStyle()

        Dim prefPanel As New PTPreferencePanel(PanelRight, ToolTip)

        Dim item As PTPreferenceItem
        With prefPanel
            mPanels.Add(prefPanel)

            AddHandler .OnChanged, AddressOf Panel_OnChanged
        End With

        'PriceAlertStyle
        Dim defaultPriceAlertStyles As New PTPriceAlertStyle
        defaultPriceAlertStyles.Reset()

        With prefPanel
            ' Reuses the new-transaction label keys, but reads from and saves to
            ' styles.priceAlerts.
            item = .AddNewItem("lbl.new.trans.play.audio")
            With item
                .value = mWorkspace.styles.priceAlerts.playAudio
                ' As in the new-transaction panel, the default is copied from the current value.
                .defaultValue = .value
            End With
            AddHandler item.OnSave, AddressOf PriceAlert_PlayAudio_OnSave

            item = .AddNewItem("lbl.new.trans.audio.file")
            With item
                .value = mWorkspace.styles.priceAlerts.audioFile
                .defaultValue = .value
                .isFile = True
                .fileFilter = mStrings.GetValue("other.filter.open.audio.file")
                .defaultFolder = Main.Main.config.soundsFolder
            End With
            AddHandler item.OnSave, AddressOf PriceAlert_AudioFile_OnSave

            ' Same button setup as the new-transaction panel: square, styled from the window
            ' style, images 0 and 1, localized tooltips.
            Dim audioButton As New SimpleButton
            Main.Main.ApplySimpleButtonStyle(audioButton, Main.Main.workspace.styles.window)

            item.extraControls.Add(audioButton)

            With audioButton
                .Name = "Play-Audio"
                .Image = ImageList16.Images(0)
                .Width = .Height
                ToolTip.SetToolTip(audioButton, mStrings.GetValue("ttip.button.play.audio"))

                AddHandler .Click, AddressOf PriceAlert_PlayAudio_Play
            End With

            audioButton = New SimpleButton
            Main.Main.ApplySimpleButtonStyle(audioButton, Main.Main.workspace.styles.window)

            item.extraControls.Add(audioButton)

            With audioButton
                .Name = "Stop-Play"
                .Image = ImageList16.Images(1)
                .Width = .Height
                ToolTip.SetToolTip(audioButton, mStrings.GetValue("ttip.button.stop.audio"))

                AddHandler .Click, AddressOf PriceAlert_PlayAudio_Stop
            End With
            ' Always added, unlike the new-transaction node.
            .AddNewNode(mStyles.Nodes, "title.alerts")
        End With
    End Sub

    ''' <summary>
    ''' The flag is converted with CBool before being stored in priceAlerts.
    ''' </summary>
    Private Sub PriceAlert_PlayAudio_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceAlerts.playAudio = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' Same guards as NewTransaction_PlayAudio_Play: the item comes from the button's Tag, and
    ''' nothing plays unless its value is a String.
    ''' </summary>
    Private Sub PriceAlert_PlayAudio_Play(sender As Object, e As System.EventArgs)
        Try
            Dim audioButton As SimpleButton = CType(sender, SimpleButton)

            If audioButton Is Nothing Then Exit Sub

            Dim item As PTPreferenceItem = audioButton.Tag

            If (item Is Nothing) Then Exit Sub

            If (item.value Is Nothing) Then Exit Sub

            If Not TypeOf (item.value) Is String Then Exit Sub

            mWaveFile.Play(item.value)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shares mWaveFile with the new-transaction buttons, so this stops playback from either panel.
    ''' </summary>
    Private Sub PriceAlert_PlayAudio_Stop(sender As Object, e As System.EventArgs)
        Try
            mWaveFile.StopLoop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same path normalization as NewTransaction_AudioFile_OnSave, but it stores into
    ''' priceAlerts.audioFile and writes the result back into the item.
    ''' </summary>
    Private Sub PriceAlert_AudioFile_OnSave(ByRef sender As PTPreferenceItem)
        Dim file As String = sender.value

        If String.IsNullOrEmpty(file) Then
            Const cClear As String = ""
            file = cClear
        Else
            If Not Main.Main.FileContainedInFolder(file, sender.defaultFolder) Then
                'Allow ppl to select any file
            Else
                file = IO.Path.GetFileName(file)
            End If
        End If

        mWorkspace.styles.priceAlerts.audioFile = file
        sender.value = file
    End Sub

    ''' <summary>
    ''' The window title comes from the string table, so it follows the current language.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.customize.display")
        End Get
    End Property

    ''' <summary>
    ''' SetLanguage runs first, while mPanels is still empty, so it only localizes the buttons and
    ''' the nodes already in the tree. CreateStyles then builds the panels and gives the styles root
    ''' its localized text.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        SetLanguage()
        CreateStyles()

        ButtonApply.Enabled = False 'We have nothing to apply
    End Sub

    ''' <summary>
    ''' Raised through the workspace's OnLanguageUpdate subscription from the constructor. It
    ''' relabels this form's buttons, nodes and panels, then lets the base class do its part.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()

        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Localizes the dialog buttons and their tooltips, then every tree node recursively by its
    ''' Name key, then all preference panels.
    ''' </summary>
    Private Sub SetLanguage()

        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        ButtonOK.Text = mStrings.GetValue("button.ok")
        ButtonApply.Text = mStrings.GetValue("button.apply")
        ButtonReload.Text = mStrings.GetValue("button.reload")

        ToolTip.SetToolTip(ButtonApply, mStrings.GetValue("ttip.button.apply"))
        ToolTip.SetToolTip(ButtonOK, mStrings.GetValue("ttip.button.ok.preferences"))
        ToolTip.SetToolTip(ButtonReload, mStrings.GetValue("ttip.button.reload.workspace"))

        SetNodeText(TreeView.Nodes)
        SetPanelText()
    End Sub

    ''' <summary>
    ''' Every panel gets the current string table and item labels, but control text is refreshed
    ''' only for the selected panel. TreeView_AfterSelect creates controls only for the panel whose
    ''' node is selected.
    ''' </summary>
    Private Sub SetPanelText()
        'Panels
        Dim selectedPanel As PTPreferencePanel = If(TreeView.SelectedNode Is Nothing, Nothing, TryCast(TreeView.SelectedNode.Tag, PTPreferencePanel))
        For Each prefPanel As PTPreferencePanel In mPanels
            prefPanel.Strings = mStrings
            For Each item As PTPreferenceItem In prefPanel.items
                item.SetItemText()
                If prefPanel Is selectedPanel Then item.SetControlText()
            Next item
            ' SetColumns runs after the labels change, once per panel.
            prefPanel.SetColumns()
        Next
    End Sub

    ''' <summary>
    ''' Recurses through the whole tree. Each node's Name is used as a string-table key, so nodes
    ''' must be added with their key as Name, as CreateStyles and AddNewNode calls do with the title
    ''' keys.
    ''' </summary>
    Private Sub SetNodeText(nodes As System.Windows.Forms.TreeNodeCollection)
        For Each node As TreeNode In nodes
            node.Text = mStrings.GetValue(node.Name)
            SetNodeText(node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' The root node under which every style panel's node is added. CreateStyles replaces it on
    ''' each call.
    ''' </summary>
    Private mStyles As TreeNode

    ''' <summary>
    ''' Each call replaces the root styles node and rebuilds every panel from the current workspace
    ''' styles. mPanels is filled in the call order below, which is also the order in which Save
    ''' runs.
    ''' </summary>
    Private Sub CreateStyles()
        ' The key doubles as the node's Name, so SetNodeText can relocalize it later.
        Const cStyles As String = "title.styles"
        ' Removing the old root first prevents a second styles branch from appearing when Reload
        ' calls this again.
        If mStyles IsNot Nothing Then mStyles.Remove()
        mStyles = TreeView.Nodes.Add(cStyles, mStrings.GetValue(cStyles))

        ' Clearing mPanels and PanelRight drops the old panels, so the following Save loop only
        ' sees panels built from the reloaded styles.
        mPanels.Clear()
        PanelRight.Controls.Clear()

        CreateWindowStylePanel()
        CreateGridStyle()
        CreateCashControlStyle()
        CreatePriceChangeStyle()
        CreateMarginLevelStyle()
        CreateOrderFormStyle()
        ' The new-transaction panel exists only while the deal feed toolbar is visible, so the
        ' number of panels in mPanels depends on that state when this runs.
        If PTFormMain.DealFeedToolbarIsVisible() Then CreateNewTransactionStyle()
        CreatePriceAlertStyle()
        CreateChatControlStyle()
    End Sub

    ''' <summary>
    ''' The panel whose controls currently fill PanelRight. Its edits live in the controls until
    ''' UpdateValues copies them into its items.
    ''' </summary>
    Private mSelectedPanel As PTPreferencePanel
    ''' <summary>
    ''' True while TreeView_AfterSelect pulls values out of the old panel and builds the new one's
    ''' controls. Panel_OnChanged ignores changes during that time, so merely switching nodes does
    ''' not enable Apply.
    ''' </summary>
    Private mSelectionInProgress As Boolean
    ''' <summary>
    ''' Set by CreateWindowStylePanel and used by the look-and-feel check box handler, together with
    ''' mButtonBackColorItem.
    ''' </summary>
    Private mBackColorItem As PTPreferenceItem
    Private mButtonBackColorItem As PTPreferenceItem

    ''' <summary>
    ''' Switches the right-hand side to the selected node's panel. The old panel's control values
    ''' are copied into its items first, because its controls are about to be removed. Nodes with no
    ''' Tag, such as the styles root, leave the area empty.
    ''' </summary>
    Private Sub TreeView_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
        Try
            Cursor = Cursors.WaitCursor

            mSelectionInProgress = True
            If mSelectedPanel IsNot Nothing Then
                mSelectedPanel.UpdateValues()
                mSelectedPanel = Nothing
            End If

            ' Each control is hidden before the collection is cleared.
            For Each ctrl As Control In PanelRight.Controls
                ctrl.Visible = False
            Next

            PanelRight.Controls.Clear()

            If Not TreeView.SelectedNode Is Nothing Then
                If TreeView.SelectedNode.Tag IsNot Nothing Then
                    ' Tag is assigned late-bound to the panel field. Only panel-tagged nodes reach
                    ' this line.
                    mSelectedPanel = TreeView.SelectedNode.Tag
                    mSelectedPanel.CreateControls()
                End If
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            ' Reset in Finally, so a failure while building controls cannot leave Panel_OnChanged
            ' permanently muted.
            mSelectionInProgress = False
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Saves and applies through the Apply handler even when Apply is disabled, then closes the
    ''' form.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ButtonApply_Click(sender, e)
        Close()
    End Sub

    ''' <summary>
    ''' Reload discards edits in this form. UpdatePreferences(True) reloads the workspace styles and
    ''' rebuilds every panel from them.
    ''' </summary>
    Private Sub ButtonReload_Click(sender As Object, e As EventArgs) Handles ButtonReload.Click
        UpdatePreferences(True)
    End Sub

    ''' <summary>
    ''' Copies this form's window state into the workspace's preferencesForm settings when the form
    ''' closes, whether it was closed through OK, Cancel or otherwise.
    ''' </summary>
    Private Sub PTFormPreferences_FormClosed(sender As Object, e As EventArgs) Handles MyBase.FormClosed

        'Make sure windowstyle settings get reset properly (in case minimize is unchecked, this form
        'will still get a maximize button.
        mWorkspace.preferencesForm.SetFrom(Me)

    End Sub

    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        UpdatePreferences(False)
    End Sub

    ''' <summary>
    ''' Cancel closes without saving. Edits not yet applied live only in the panels and are lost.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' In Apply mode it copies the visible panel's edits into its items, saves every panel and
    ''' restyles the main form, workspace and this form, marking the workspace changed. In refresh
    ''' mode it first reloads styles and rebuilds the panels, then runs the same save and restyle,
    ''' marking styles unchanged. The form is disabled during the work and re-enabled in Finally.
    ''' </summary>
    Private Sub UpdatePreferences(refreshOnly As Boolean)
        Try
            Cursor = Cursors.WaitCursor
            Enabled = False

            If refreshOnly Then
                Main.Main.mainForm.ReloadWorkspaceStyles()

                ' The node name is captured before CreateStyles removes the old nodes, so the
                ' matching new node can be selected afterwards.
                Dim selectedNodeName As String = String.Empty
                If TreeView.SelectedNode IsNot Nothing Then
                    selectedNodeName = TreeView.SelectedNode.Name
                End If

                CreateStyles()

                If Not String.IsNullOrEmpty(selectedNodeName) Then
                    ' The lookup searches only children of the new styles root. Setting
                    ' SelectedNode raises TreeView_AfterSelect, which builds the controls for the
                    ' matching new panel.
                    TreeView.SelectedNode = mStyles.Nodes(selectedNodeName)
                End If

            End If

            ' Pending edits in the visible controls are copied into their items first. Otherwise
            ' Save would write the values from before the last edit.
            If mSelectedPanel IsNot Nothing Then mSelectedPanel.UpdateValues()
            ' Save runs on every panel in creation order. The OnSave handlers wired in the Create
            ' methods are the only shown code that writes edited values into mWorkspace.styles.
            For Each prefPanel As PTPreferencePanel In mPanels
                prefPanel.Save()
            Next
            ' The main form, the workspace and this form are restyled in that order, after all
            ' values are saved.
            Main.Main.mainForm.UpdateStyle()
            mWorkspace.ApplyStyles()
            UpdateStyle()
            ' Example: Apply sets both workspace.changed and styles.changed to True. Reload leaves
            ' workspace.changed as it was and sets styles.changed to False, because the values
            ' only came back from the stored styles.
            If Not refreshOnly Then mWorkspace.changed = True
            mWorkspace.styles.changed = Not refreshOnly
            ' Disabled after every successful run, so it only turns on again through
            ' Panel_OnChanged or one of the click handlers.
            ButtonApply.Enabled = False
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
            Enabled = True
            ' Whether or not an exception occurred, the form and its OK, Cancel and Reload buttons
            ' are enabled again here. Apply is left disabled after a successful run.
            ButtonOK.Enabled = True
            ButtonCancel.Enabled = True
            ButtonReload.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Shared OnChanged handler for every panel. It enables Apply on the first edit, unless a tree
    ''' selection is in progress. The non-short-circuit And evaluates both flags, which has no side
    ''' effect here.
    ''' </summary>
    Private Sub Panel_OnChanged(sender As Object)
        If (Not ButtonApply.Enabled) And (Not mSelectionInProgress) Then ButtonApply.Enabled = True
    End Sub

End Class
End Namespace
