Imports ProTrader.Config
Imports ProTrader.ProGrid
Imports System.Xml.Serialization
Imports EvtaTro.Tools.Common.Services.Style.Data
Imports PresentationControls
Imports ProTrader.CommonLib

Namespace workspace

''' <summary>
''' Window-wide fonts and colours, plus the scroll bar colours, published through IWindowStyle.
''' Fields are public so the XML serializer can read and write them, and any field missing from the
''' stored settings comes back as Nothing until Initialize runs.
''' </summary>
Public Class PTWindowStyle
    Implements IPTStyle
    Implements EvtaTro.Tools.Common.Services.Style.Data.IWindowStyle

    Public font As PTXmlFont
    Public textBoxFont As PTXmlFont
    Public backColor As PTXmlColor
    Public textBoxBackColor As PTXmlColor
    Public textBoxReadOnlyBackColor As PTXmlColor
    Public dropDownHighlightColor As PTXmlColor
    Public buttonBackColor As PTXmlColor
    Public controlBorderColor As PTXmlColor

    Public scrollBarBackColor As PTXmlColor
    Public scrollBarBorderColor As PTXmlColor
    Public scrollBarDisabledBorderColor As PTXmlColor
    Public scrollBarThumbColor As PTXmlColor
    Public scrollBarThumbHoverColor As PTXmlColor
    Public scrollBarThumbPressedColor As PTXmlColor
    Public scrollBarArrowColor As PTXmlColor
    Public scrollBarArrowHoverColor As PTXmlColor
    Public scrollBarArrowPressedColor As PTXmlColor
    Public scrollBarArrowDisabledColor As PTXmlColor
    Public scrollBarArrowBackColor As PTXmlColor
    Public scrollBarArrowHoverBackColor As PTXmlColor
    Public scrollBarArrowPressedBackColor As PTXmlColor

    ''' <summary>
    ''' Initialize never touches these flags, so after loading they keep the stored value, or False
    ''' when the value is missing. Only Reset sets them to True.
    ''' </summary>
    Public minimizeBox As Boolean
    Public maximizeBox As Boolean
    Public useLookAndFeel As Boolean
    Public toolBorder As Boolean

    ''' <summary>
    ''' Fills only the fields that are still Nothing after loading, so stored user choices survive
    ''' and this can run any number of times. Every default here is repeated in Reset, so a changed
    ''' default has to be edited in both places.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If Me.font Is Nothing Then
            Me.font = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Microsoft Sans Serif", 8.25)
                Me.font.SetFrom(defaultFont)
            End Using
        End If
        ' This is checked apart from the font itself because a stored font can come back without a
        ' foreColor, and code reading the font colour would then get Nothing.
        If Me.font.foreColor Is Nothing Then Me.font.foreColor = New PTXmlColor(Drawing.SystemColors.ControlText)

        If Me.textBoxFont Is Nothing Then
            Me.textBoxFont = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Point)
                Me.textBoxFont.SetFrom(defaultFont)
            End Using
        End If
        If Me.textBoxFont.foreColor Is Nothing Then Me.textBoxFont.foreColor = New PTXmlColor(Drawing.Color.Black)

        If Me.backColor Is Nothing Then Me.backColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.textBoxBackColor Is Nothing Then Me.textBoxBackColor = New PTXmlColor(Drawing.Color.White)
        If Me.textBoxReadOnlyBackColor Is Nothing Then Me.textBoxReadOnlyBackColor = New PTXmlColor(Drawing.Color.White)
        If Me.buttonBackColor Is Nothing Then Me.buttonBackColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.controlBorderColor Is Nothing Then Me.controlBorderColor = New PTXmlColor(Drawing.Color.Empty)
        ' This is the same value as PTGridStyle.mouseOverHighlightColorTop, which keeps the
        ' drop-down highlight and the grid hover row alike unless a user changes one of them.
        If Me.dropDownHighlightColor Is Nothing Then Me.dropDownHighlightColor = New PTXmlColor(255, 253, 248, 225)

        ' The scroll bar defaults come in groups: normal, hover, pressed and disabled states for
        ' the thumb and the arrows. Changing one state without the others can make the states hard
        ' to tell apart.
        If Me.scrollBarBackColor Is Nothing Then Me.scrollBarBackColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.scrollBarBorderColor Is Nothing Then Me.scrollBarBorderColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.scrollBarDisabledBorderColor Is Nothing Then Me.scrollBarDisabledBorderColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.scrollBarThumbColor Is Nothing Then Me.scrollBarThumbColor = New PTXmlColor(255, 205, 205, 205)
        If Me.scrollBarThumbHoverColor Is Nothing Then Me.scrollBarThumbHoverColor = New PTXmlColor(255, 166, 166, 166)
        If Me.scrollBarThumbPressedColor Is Nothing Then Me.scrollBarThumbPressedColor = New PTXmlColor(255, 96, 96, 96)
        If Me.scrollBarArrowColor Is Nothing Then Me.scrollBarArrowColor = New PTXmlColor(255, 96, 96, 96)
        If Me.scrollBarArrowHoverColor Is Nothing Then Me.scrollBarArrowHoverColor = New PTXmlColor(Drawing.Color.Black)
        If Me.scrollBarArrowPressedColor Is Nothing Then Me.scrollBarArrowPressedColor = New PTXmlColor(255, 241, 241, 241)
        If Me.scrollBarArrowDisabledColor Is Nothing Then Me.scrollBarArrowDisabledColor = New PTXmlColor(255, 191, 191, 191)
        If Me.scrollBarArrowBackColor Is Nothing Then Me.scrollBarArrowBackColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.scrollBarArrowHoverBackColor Is Nothing Then Me.scrollBarArrowHoverBackColor = New PTXmlColor(255, 218, 218, 218)
        If Me.scrollBarArrowPressedBackColor Is Nothing Then Me.scrollBarArrowPressedBackColor = New PTXmlColor(255, 96, 96, 96)
    End Sub

    ''' <summary>
    ''' Sets every value back to its factory default. It writes through SetFrom into the objects
    ''' that already exist rather than assigning new ones, except for the four flags.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        ' Must run first: it makes sure every field and every font foreColor exists, so none of
        ' the SetFrom calls below meet Nothing.
        Initialize()
        Using defaultFont As New Drawing.Font("Microsoft Sans Serif", 8.25)
            font.SetFrom(defaultFont)
        End Using
        font.foreColor.SetFrom(Drawing.SystemColors.ControlText)

        Using defaultFont As New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Point)
            textBoxFont.SetFrom(defaultFont)
        End Using
        textBoxFont.foreColor.SetFrom(Drawing.Color.Black)

        backColor.SetFrom(Drawing.SystemColors.Control)
        textBoxBackColor.SetFrom(Drawing.Color.White)
        textBoxReadOnlyBackColor.SetFrom(Drawing.Color.White)
        buttonBackColor.SetFrom(Drawing.SystemColors.Control)
        controlBorderColor.SetFrom(Drawing.Color.Empty)
        dropDownHighlightColor.SetFrom(255, 253, 248, 225)

        scrollBarBackColor.SetFrom(Drawing.SystemColors.Control)
        scrollBarBorderColor.SetFrom(Drawing.SystemColors.Control)
        scrollBarDisabledBorderColor.SetFrom(Drawing.SystemColors.Control)
        scrollBarThumbColor.SetFrom(255, 205, 205, 205)
        scrollBarThumbHoverColor.SetFrom(255, 166, 166, 166)
        scrollBarThumbPressedColor.SetFrom(255, 96, 96, 96)
        scrollBarArrowColor.SetFrom(255, 96, 96, 96)
        scrollBarArrowHoverColor.SetFrom(Drawing.Color.Black)
        scrollBarArrowPressedColor.SetFrom(255, 241, 241, 241)
        scrollBarArrowDisabledColor.SetFrom(255, 191, 191, 191)
        scrollBarArrowBackColor.SetFrom(Drawing.SystemColors.Control)
        scrollBarArrowHoverBackColor.SetFrom(255, 218, 218, 218)
        scrollBarArrowPressedBackColor.SetFrom(255, 96, 96, 96)

        ' These are the only places that give the flags a True default. A style that has only been
        ' through Initialize and never Reset has all four set to False.
        minimizeBox = True
        maximizeBox = True
        toolBorder = True
        useLookAndFeel = True
    End Sub

    ''' <summary>
    ''' These interface members are Private, so they can be reached only through IWindowStyle. The
    ''' interface names differ from the field names (windowBackColor reads backColor), so search by
    ''' the Implements clause, not by the name.
    ''' </summary>
    Private ReadOnly Property IWindowStyle_WindowBackColor As IXmlColor Implements IWindowStyle.windowBackColor
        Get
            Return backColor
        End Get
    End Property

    Private ReadOnly Property IWindowStyle_ControlBorderColor As IXmlColor Implements IWindowStyle.controlBorderColor
        Get
            Return controlBorderColor
        End Get
    End Property

    Private ReadOnly Property IWindowStyle_ButtonBackColor As IXmlColor Implements IWindowStyle.buttonBackColor
        Get
            Return buttonBackColor
        End Get
    End Property

    Private ReadOnly Property IWindowStyle_DropDownHighlightColor As IXmlColor Implements IWindowStyle.dropDownHighlightColor
        Get
            Return dropDownHighlightColor
        End Get
    End Property

    ''' <summary>
    ''' IScrollBarStyle is not in this class's Implements list. Its members can be mapped here only
    ''' because IWindowStyle or IPTStyle inherits it. The scrollBar prefix is dropped in the
    ''' interface names.
    ''' </summary>
    Private ReadOnly Property IScrollBarStyle_BackColor As IXmlColor Implements IScrollBarStyle.backColor
        Get
            Return scrollBarBackColor
        End Get
    End Property

    Private ReadOnly Property IScrollBarStyle_DisabledBorderColor As IXmlColor Implements IScrollBarStyle.disabledBorderColor
        Get
            Return scrollBarDisabledBorderColor
        End Get
    End Property

    Private ReadOnly Property IScrollBarStyle_ThumbColor As IXmlColor Implements IScrollBarStyle.thumbColor
        Get
            Return scrollBarThumbColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ThumbHoverColor As IXmlColor Implements IScrollBarStyle.thumbHoverColor
        Get
            Return scrollBarThumbHoverColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ThumbPressedColor As IXmlColor Implements IScrollBarStyle.thumbPressedColor
        Get
            Return scrollBarThumbPressedColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowColor As IXmlColor Implements IScrollBarStyle.arrowColor
        Get
            Return scrollBarArrowColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowHoverColor As IXmlColor Implements IScrollBarStyle.arrowHoverColor
        Get
            Return scrollBarArrowHoverColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowPressedColor As IXmlColor Implements IScrollBarStyle.arrowPressedColor
        Get
            Return scrollBarArrowPressedColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowDisabledColor As IXmlColor Implements IScrollBarStyle.arrowDisabledColor
        Get
            Return scrollBarArrowDisabledColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowBackColor As IXmlColor Implements IScrollBarStyle.arrowBackColor
        Get
            Return scrollBarArrowBackColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowHoverBackColor As IXmlColor Implements IScrollBarStyle.arrowHoverBackColor
        Get
            Return scrollBarArrowHoverBackColor
        End Get
    End Property


    Private ReadOnly Property IScrollBarStyle_ArrowPressedBackColor As IXmlColor Implements IScrollBarStyle.arrowPressedBackColor
        Get
            Return scrollBarArrowPressedBackColor
        End Get
    End Property

    Private ReadOnly Property IWindowStyle_TextBoxFont As IXmlFont Implements IWindowStyle.textBoxFont
        Get
            Return textBoxFont
        End Get
    End Property

    Private ReadOnly Property IWindowStyle_TextBoxReadOnlyBackColor As IXmlColor Implements IWindowStyle.textBoxReadOnlyBackColor
        Get
            Return textBoxReadOnlyBackColor
        End Get
    End Property

    Private ReadOnly Property IWindowStyle_font As IXmlFont Implements IWindowStyle.font
        Get
            Return Me.font
        End Get
    End Property
End Class


''' <summary>
''' Plain colour holder with no defaults of its own. PTGridStyle.Initialize creates it and fills
''' each colour that is Nothing, and PTGridStyle.Reset restores the defaults, so an instance used on
''' its own can hold Nothing in any field.
''' </summary>
Public Class PTFilterEditorStyleData
    ''' <summary>
    '''  Color to be used when displaying group operator (AND, OR) in the filter's 
    '''  treeview column
    ''' </summary>
    Public groupOperatorColor As PTXmlColor

    ''' <summary>
    '''  Color to be used when displaying field name in the filter's treeview column
    ''' </summary>
    Public fieldNameColor As PTXmlColor

    ''' <summary>
    '''  Color to be used when displaying operator in the filter's treeview column
    ''' </summary>
    Public operatorColor As PTXmlColor

    ''' <summary>
    '''  Color to be used when displaying value(s) in the filter's treeview column
    ''' </summary>
    Public valueColor As PTXmlColor

    ''' <summary>
    '''  Color to be used when displaying empty value(s) in the filter's treeview column
    ''' </summary>
    Public emptyValueColor As PTXmlColor

    ''' <summary>
    '''  Color to be used when drawing treeview's treelines
    ''' </summary>
    Public treelineColor As PTXmlColor
End Class

''' <summary>
''' Grid fonts and colours. Every font defaults to Arial at mDefaultFontSize, and most backgrounds
''' are top/bottom gradient pairs.
''' </summary>
Public Class PTGridStyle
    Implements IPTStyle

    ''' <summary>
    '''  The regular font used for the grid headers
    ''' </summary>
    Public fontHeader As PTXmlFont

    ''' <summary>
    '''  The font used for the grid header when the column is sorted and/or filtered
    ''' </summary>
    Public fontHeaderFiltered As PTXmlFont

    ''' <summary>
    '''  The regular font used for the grid rows
    ''' </summary>
    Public fontRow As PTXmlFont

    '''<summary>
    ''' The regular font used for the caption column
    '''</summary>
    Public fontCaptionColumn As PTXmlFont

    ''' <summary>
    '''  The top color used to create the vertical gradient for the grid's header,
    '''  typically the lighter of the two colors
    ''' </summary>
    Public backColorHeaderTop As PTXmlColor

    ''' <summary>
    '''  The middle color used to create the vertical gradient for the grid's header.
    '''  Setting this to Empty will result in no middle color
    ''' </summary>
    Public backColorHeaderMiddle As PTXmlColor

    ''' <summary>
    '''  The bottom color used to create the vertical gradient for the grid's header,
    '''  typically the darker of the two colors.
    ''' </summary>
    Public backColorHeaderBottom As PTXmlColor

    ''' <summary>
    '''  The solid color used to render all background elements that are associated
    '''  with the grid's header, but are outside the table itself. This typically
    '''  comes into play when using multiline headers. Setting this to
    '''  [System.Drawing.Color.Empty] will result in no rendering.
    ''' </summary>
    '''<remarks>This is not applicable in the DevExpress Table control.</remarks>
    Public backColorHeaderPanel As PTXmlColor

    ''' <summary>
    '''  The top color used to create the vertical gradient for the grid's header
    '''  when a filter is being applied.
    ''' </summary>
    Public backColorHeaderFilteredTop As PTXmlColor

    ''' <summary>
    '''  The bottom color used to create the vertical gradient for the grid's header
    '''  when a filter is being applied.
    ''' </summary>
    Public backColorHeaderFilteredBottom As PTXmlColor

    ''' <summary>
    '''  The top color used to create the vertical gradient for the grid's data rows,
    '''  typically the darker of the two colors.
    ''' </summary>
    Public backColorEvenRowTop As PTXmlColor

    ''' <summary>
    '''  The bottom color used to create the vertical gradient for the grid's data
    '''  rows, typically the lighter of the two colors.
    ''' </summary>
    Public backColorEvenRowBottom As PTXmlColor

    ''' <summary>
    '''  The top color used to create the vertical gradient for the grid's odd data 
    '''  rows. By having an alternating background color, the user can easily keep 
    '''  track of which row the mouse guide is on.
    ''' </summary>
    Public backColorOddRowTop As PTXmlColor

    ''' <summary>
    '''  The bottom color used to create the vertical gradient for the grid's odd 
    '''  data rows. By having an alternating background color, the user can easily 
    '''  keep track of which row the mouse guide is on.
    ''' </summary>
    Public backColorOddRowBottom As PTXmlColor

    ''' <summary>
    ''' The top bounding color used to create the vertical gradient for the grid's row 
    ''' when the mouse pointer hovers over a row 
    ''' </summary>
    Public mouseOverHighlightColorTop As PTXmlColor

    ''' <summary>
    ''' The middle bounding color used to create the vertical gradient for the grid's row 
    ''' when the mouse pointer hovers over a row 
    ''' </summary>
    Public mouseOverHighlightColorMiddle As PTXmlColor

    ''' <summary>
    ''' The bottom bounding color used to create the vertical gradient for the grid's row 
    ''' when the mouse pointer hovers over a row 
    ''' </summary>
    Public mouseOverHighlightColorBottom As PTXmlColor

    '''<summary>
    ''' The color used to create the vertical grid cell border for the row ATM is currently trading
    '''</summary>
    Public ATMRowColor As PTXmlColor

    ''' <summary>
    '''  The solid color used to render all background elements that are associated
    '''  with the grid, but are outside the table itself (such as when all
    '''  columns are hidden or removed).
    ''' </summary>
    Public backColorEmpty As PTXmlColor


    ''' <summary>
    '''  Summary's font
    ''' </summary>
    Public fontSummary As PTXmlFont

    ''' <summary>
    '''  The top color used to create the vertical gradient for the grid's summary,
    '''  typically the lighter of the two colors
    ''' </summary>
    Public backColorSummaryTop As PTXmlColor

    ''' <summary>
    '''  The bottom color used to create the vertical gradient for the grid's summary,
    '''  typically the darker of the two colors.
    ''' </summary>
    Public backColorSummaryBottom As PTXmlColor

    ''' <summary>
    '''  The solid color used to render the background of the caption column
    ''' </summary>
    Public backColorCaptionColumn As PTXmlColor

    '''<summary>
    ''' The solid color used to render the Foreground of the callcontrol
    '''</summary>
    Public foreColorErrorCell As PTXmlColor

    '''<summary>
    ''' Object containing color to be used when drawing Ptfiltereditors
    '''</summary>
    Public filterEditorStyle As PTFilterEditorStyleData

    ''' <summary>
    ''' Same rule as the window style: only Nothing fields get defaults. Each font's foreColor is
    ''' checked on its own because a stored font can come back without one.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If Me.fontHeader Is Nothing Then
            Me.fontHeader = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
                Me.fontHeader.SetFrom(defaultFont)
            End Using
        End If
        If Me.fontHeader.foreColor Is Nothing Then Me.fontHeader.foreColor = New PTXmlColor(Drawing.Color.Black)

        If Me.fontHeaderFiltered Is Nothing Then
            Me.fontHeaderFiltered = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
                Me.fontHeaderFiltered.SetFrom(defaultFont)
            End Using
        End If
        If Me.fontHeaderFiltered.foreColor Is Nothing Then Me.fontHeaderFiltered.foreColor = New PTXmlColor(Drawing.Color.Black)

        If Me.fontRow Is Nothing Then
            Me.fontRow = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
                Me.fontRow.SetFrom(defaultFont)
            End Using
        End If
        If Me.fontRow.foreColor Is Nothing Then Me.fontRow.foreColor = New PTXmlColor(Drawing.Color.Black)

        If Me.fontCaptionColumn Is Nothing Then
            Me.fontCaptionColumn = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
                Me.fontCaptionColumn.SetFrom(defaultFont)
            End Using
        End If
        If Me.fontCaptionColumn.foreColor Is Nothing Then Me.fontCaptionColumn.foreColor = New PTXmlColor(Drawing.Color.Black)

        If Me.backColorHeaderTop Is Nothing Then Me.backColorHeaderTop = New PTXmlColor(255, 211, 211, 211)
        ' The default middle colour is White between two grey ends. Per the field's summary, Empty
        ' instead of White gives a plain two-colour gradient.
        If Me.backColorHeaderMiddle Is Nothing Then Me.backColorHeaderMiddle = New PTXmlColor(Drawing.Color.White)
        If Me.backColorHeaderBottom Is Nothing Then Me.backColorHeaderBottom = New PTXmlColor(255, 211, 211, 211)
        ' Empty here means the header panel is not drawn at all, as the field's summary describes.
        If Me.backColorHeaderPanel Is Nothing Then Me.backColorHeaderPanel = New PTXmlColor(Drawing.Color.Empty)
        If Me.backColorHeaderFilteredTop Is Nothing Then Me.backColorHeaderFilteredTop = New PTXmlColor(255, 211, 211, 211)
        If Me.backColorHeaderFilteredBottom Is Nothing Then Me.backColorHeaderFilteredBottom = New PTXmlColor(255, 211, 211, 211)

        If Me.backColorEvenRowTop Is Nothing Then Me.backColorEvenRowTop = New PTXmlColor(255, 225, 225, 225)
        If Me.backColorEvenRowBottom Is Nothing Then Me.backColorEvenRowBottom = New PTXmlColor(Drawing.Color.White)
        If Me.backColorOddRowTop Is Nothing Then Me.backColorOddRowTop = New PTXmlColor(255, 216, 230, 216)
        If Me.backColorOddRowBottom Is Nothing Then Me.backColorOddRowBottom = New PTXmlColor(255, 240, 255, 240)

        If Me.mouseOverHighlightColorTop Is Nothing Then Me.mouseOverHighlightColorTop = New PTXmlColor(255, 253, 248, 225)
        If Me.mouseOverHighlightColorMiddle Is Nothing Then Me.mouseOverHighlightColorMiddle = New PTXmlColor(255, 253, 248, 225)
        If Me.mouseOverHighlightColorBottom Is Nothing Then Me.mouseOverHighlightColorBottom = New PTXmlColor(255, 253, 232, 172)

        If Me.ATMRowColor Is Nothing Then Me.ATMRowColor = New PTXmlColor(Drawing.Color.Blue)

        If Me.backColorEmpty Is Nothing Then Me.backColorEmpty = New PTXmlColor(Drawing.Color.White)

        If Me.fontSummary Is Nothing Then
            Me.fontSummary = New PTXmlFont()
            Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
                Me.fontSummary.SetFrom(defaultFont)
            End Using
        End If
        ' The summary text defaults to a dark grey rather than the Black used by the other grid
        ' fonts.
        If Me.fontSummary.foreColor Is Nothing Then Me.fontSummary.foreColor = New PTXmlColor(255, 60, 60, 60)
        If Me.backColorSummaryTop Is Nothing Then Me.backColorSummaryTop = New PTXmlColor(Drawing.SystemColors.ControlLight)
        ' Per the field's summary, the summary gradient runs from ControlLight at the top to
        ' Transparent at the bottom.
        If Me.backColorSummaryBottom Is Nothing Then Me.backColorSummaryBottom = New PTXmlColor(Drawing.Color.Transparent)
        If Me.backColorCaptionColumn Is Nothing Then Me.backColorCaptionColumn = New PTXmlColor(Drawing.SystemColors.Control)

        If Me.foreColorErrorCell Is Nothing Then Me.foreColorErrorCell = New PTXmlColor(Drawing.Color.Red)

        ' The holder is created first so the With block below never works on Nothing. A stored
        ' holder that lacks some colours gets only those filled.
        If Me.filterEditorStyle Is Nothing Then Me.filterEditorStyle = New PTFilterEditorStyleData()
        With Me.filterEditorStyle
            If .groupOperatorColor Is Nothing Then .groupOperatorColor = New PTXmlColor(Drawing.Color.Red)
            If .fieldNameColor Is Nothing Then .fieldNameColor = New PTXmlColor(Drawing.Color.Blue)
            If .operatorColor Is Nothing Then .operatorColor = New PTXmlColor(Drawing.Color.Green)
            If .valueColor Is Nothing Then .valueColor = New PTXmlColor(Drawing.Color.Black)
            If .emptyValueColor Is Nothing Then .emptyValueColor = New PTXmlColor(Drawing.Color.Gray)
            If .treelineColor Is Nothing Then .treelineColor = New PTXmlColor(Drawing.Color.Gray)
        End With
    End Sub

    ''' <summary>
    ''' Initialize runs first so every font, foreColor and filter editor colour exists before
    ''' SetFrom writes the defaults into them.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Initialize()
        Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
            Me.fontHeader.SetFrom(defaultFont)
        End Using
        Me.fontHeader.foreColor.SetFrom(Drawing.Color.Black)
        Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
            Me.fontHeaderFiltered.SetFrom(defaultFont)
        End Using
        Me.fontHeaderFiltered.foreColor.SetFrom(Drawing.Color.Black)
        Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
            Me.fontRow.SetFrom(defaultFont)
        End Using
        Me.fontRow.foreColor.SetFrom(Drawing.Color.Black)
        Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
            Me.fontCaptionColumn.SetFrom(defaultFont)
        End Using
        Me.fontCaptionColumn.foreColor.SetFrom(Drawing.Color.Black)

        Using defaultFont As New Drawing.Font("Arial", mDefaultFontSize)
            Me.fontSummary.SetFrom(defaultFont)
        End Using
        Me.fontSummary.foreColor.SetFrom(255, 60, 60, 60)

        Me.backColorHeaderTop.SetFrom(255, 211, 211, 211)
        Me.backColorHeaderMiddle.SetFrom(Drawing.Color.White)
        Me.backColorHeaderBottom.SetFrom(255, 211, 211, 211)
        Me.backColorHeaderPanel.SetFrom(Drawing.Color.Empty)

        Me.backColorHeaderFilteredTop.SetFrom(255, 211, 211, 211)
        Me.backColorHeaderFilteredBottom.SetFrom(255, 211, 211, 211)

        Me.backColorEvenRowTop.SetFrom(255, 225, 225, 225)
        Me.backColorEvenRowBottom.SetFrom(Drawing.Color.White)
        Me.backColorOddRowTop.SetFrom(255, 216, 230, 216)
        Me.backColorOddRowBottom.SetFrom(255, 240, 255, 240)

        Me.mouseOverHighlightColorTop.SetFrom(255, 253, 248, 225)
        Me.mouseOverHighlightColorMiddle.SetFrom(255, 253, 248, 225)
        Me.mouseOverHighlightColorBottom.SetFrom(255, 253, 232, 172)

        Me.ATMRowColor.SetFrom(Drawing.Color.Blue)

        Me.backColorEmpty.SetFrom(Drawing.Color.White)
        Me.backColorSummaryTop.SetFrom(Drawing.SystemColors.ControlLight)
        Me.backColorSummaryBottom.SetFrom(Drawing.Color.Transparent)

        Me.backColorCaptionColumn.SetFrom(Drawing.SystemColors.Control)

        Me.foreColorErrorCell.SetFrom(Drawing.Color.Red)

        ' This relies on Initialize having created filterEditorStyle and all six of its colours.
        ' Without that call, this block would fail on the first Nothing.
        With Me.filterEditorStyle
            .groupOperatorColor.SetFrom(Drawing.Color.Red)
            .fieldNameColor.SetFrom(Drawing.Color.Blue)
            .operatorColor.SetFrom(Drawing.Color.Green)
            .valueColor.SetFrom(Drawing.Color.Black)
            .emptyValueColor.SetFrom(Drawing.Color.Gray)
            .treelineColor.SetFrom(Drawing.Color.Gray)
        End With
    End Sub

    ''' <summary>
    ''' XmlIgnore keeps this out of the stored settings. It always returns the constant, so saved
    ''' files cannot change it.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property defaultFontSize() As Single
        Get
            Return mDefaultFontSize
        End Get
    End Property

    ''' <summary>
    ''' This is 8.25 points, shared by every grid font default in both Initialize and Reset.
    ''' </summary>
    Private Const mDefaultFontSize As Single = 8.25
End Class

''' <summary>
''' One-stop place for Pricing window colors and fonts
''' </summary>
Public Class PTPricesViewStyle
    Implements IPTStyle

    Public instrumentLabelFont As PTXmlFont
    Public instrumentItemFont As PTXmlFont
    Public overlayTextFont As PTXmlFont

    Public quoteViewBackgroundColor As PTXmlColor
    Public instrumentFinderBackgroundColor As PTXmlColor
    Public expanderBackgroundColor As PTXmlColor
    Public instrumentBackgroundColor As PTXmlColor
    Public overlayGlowColor As PTXmlColor

    ''' <summary>
    ''' Colours are filled one by one. Each font gets only a family and a foreColor, and only when
    ''' the whole font is missing.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If Me.quoteViewBackgroundColor Is Nothing Then Me.quoteViewBackgroundColor = New PTXmlColor(Drawing.Color.AliceBlue)
        If Me.instrumentFinderBackgroundColor Is Nothing Then Me.instrumentFinderBackgroundColor = New PTXmlColor(Drawing.Color.LightGray)
        If Me.expanderBackgroundColor Is Nothing Then Me.expanderBackgroundColor = New PTXmlColor(Drawing.SystemColors.Control)
        If Me.instrumentBackgroundColor Is Nothing Then Me.instrumentBackgroundColor = New PTXmlColor(Drawing.Color.White)
        If Me.overlayGlowColor Is Nothing Then Me.overlayGlowColor = New PTXmlColor(Drawing.Color.Yellow)

        ' Unlike the other styles, foreColor is set only while creating the font. A stored font
        ' that comes back without a foreColor keeps Nothing after Initialize.
        If Me.instrumentLabelFont Is Nothing Then
            Me.instrumentLabelFont = New PTXmlFont()
            Me.instrumentLabelFont.fontFamily = "Tahoma"
            Me.instrumentLabelFont.foreColor = New PTXmlColor(Drawing.Color.Black)
        End If
        If Me.instrumentItemFont Is Nothing Then
            Me.instrumentItemFont = New PTXmlFont()
            Me.instrumentItemFont.fontFamily = "Tahoma"
            Me.instrumentItemFont.foreColor = New PTXmlColor(Drawing.Color.Black)
        End If
        If Me.overlayTextFont Is Nothing Then
            Me.overlayTextFont = New PTXmlFont()
            Me.overlayTextFont.fontFamily = "Tahoma"
            Me.overlayTextFont.foreColor = New PTXmlColor(Drawing.Color.Black)
        End If
    End Sub

    ''' <summary>
    ''' Colours are reset in place through SetFrom, but fonts get only their family and a fresh
    ''' foreColor. Any other font setting a user changed is kept.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Initialize()

        Me.quoteViewBackgroundColor.SetFrom(Drawing.Color.AliceBlue)
        Me.instrumentFinderBackgroundColor.SetFrom(Drawing.Color.LightGray)
        Me.expanderBackgroundColor.SetFrom(Drawing.SystemColors.Control)
        Me.instrumentBackgroundColor.SetFrom(Drawing.Color.White)
        Me.overlayGlowColor.SetFrom(Drawing.Color.Yellow)

        Me.instrumentLabelFont.fontFamily = "Tahoma"
        ' This assigns a new PTXmlColor instead of calling SetFrom, so the font no longer holds
        ' its previous foreColor object. Anything still holding the old object keeps the old
        ' colour.
        Me.instrumentLabelFont.foreColor = New PTXmlColor(Drawing.Color.Black)
        Me.instrumentItemFont.fontFamily = "Tahoma"
        Me.instrumentItemFont.foreColor = New PTXmlColor(Drawing.Color.Black)
        Me.overlayTextFont.fontFamily = "Tahoma"
        Me.overlayTextFont.foreColor = New PTXmlColor(Drawing.Color.Black)
    End Sub
End Class
End Namespace
