' Gives the main menu strip a renderer built from a PTMainMenuStyle that each subclass supplies. A
' ProfessionalColorTable maps that style's colours onto menu and button states. Every selected and
' pressed colour for menu items and buttons, including borders and highlights, resolves to the
' style's selected back colour, so highlights draw as a flat fill with transparent item borders.
' Check-mark backgrounds use their own three style colours.
Option Strict On

Imports PTPresentation
Imports System.Windows.Forms
Imports ProTrader.workspace

Namespace Controls

    Friend MustInherit Class PTMainMenuStripBase
        Inherits MenuStrip

        ''' <summary>
        ''' Read from the base constructor through UpdateStyle, before the subclass constructor body
        ''' runs, so an override cannot rely on state that constructor sets.
        ''' </summary>
        Public MustOverride ReadOnly Property MainMenuStyle() As PTMainMenuStyle

        Protected Sub New()
            Me.UpdateStyle()
        End Sub


        ''' <summary>
        ''' Call again after the style changes: each call builds a new renderer from whatever
        ''' MainMenuStyle returns at that moment.
        ''' </summary>
        Public Sub UpdateStyle()

            Me.Renderer = New PTMainMenuRenderer(Me.MainMenuStyle)
        End Sub


    End Class


    Friend Class PTMainMenuColorTable
        Inherits ProfessionalColorTable

        ' Fields
        Private m_style As PTMainMenuStyle

        ' Methods
        Public Sub New(ByVal style As PTMainMenuStyle)
            ' Each colour property reads from this style when asked, rather than caching colours
            ' at construction.
            Me.m_style = style
        End Sub

        ' Properties
        Public Overrides ReadOnly Property MenuItemBorder() As Color
            Get
                ' A transparent border leaves selected items with only their fill.
                Return Color.Transparent
            End Get
        End Property

        ''' <summary>
        ''' Begin and end return the same colour, so the selection gradient is a solid fill; the
        ''' pressed gradient below does the same.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelectedGradientBegin() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property MenuItemSelectedGradientEnd() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property MenuItemPressedGradientBegin() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property MenuItemPressedGradientEnd() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        ''' <summary>
        ''' Checked items take separate style colours for their selected, normal and pressed states.
        ''' </summary>
        Public Overrides ReadOnly Property CheckSelectedBackground() As Color
            Get
                Return Me.m_style.itemCheckSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property CheckBackground() As Color
            Get
                Return Me.m_style.itemCheckBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property CheckPressedBackground() As Color
            Get
                Return Me.m_style.itemCheckPressedBackColor.ToColor
            End Get
        End Property

        ''' <summary>
        ''' Button borders and highlights reuse the selection colour, so hovered and pressed buttons
        ''' show no distinct outline.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedBorder() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonSelectedBorder() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonPressedGradientBegin() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        ''' <summary>
        ''' Begin, middle and end share one colour, so pressed and selected button gradients are
        ''' solid.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonPressedGradientEnd() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonPressedHighlight() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonPressedHighlightBorder() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonSelectedGradientMiddle() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonSelectedHighlight() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonSelectedHighlightBorder() As Color
            Get
                Return Me.m_style.itemSelectedBackColor.ToColor
            End Get
        End Property

        ''' <summary>
        ''' Matches the gradient colours, so selection looks the same whether or not it is painted
        ''' as a gradient.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelected() As Color
            Get
                Return m_style.itemSelectedBackColor.ToColor
            End Get
        End Property


    End Class

End Namespace
