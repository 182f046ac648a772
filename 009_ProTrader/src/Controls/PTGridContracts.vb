Namespace Controls

    ''' <summary>How a grid column shows and handles its cells.</summary>
    Public Enum ptGridColumnType
        Normal
        NotShownInGrid
        Link
        Checkbox
        ProductCombobox
        ''' <summary>The cell is coloured by whether its value went up or down.</summary>
        HigherLowerColorStyle
        HigherLowerColorStyleAndLink
    End Enum

    ''' <summary>How a grid cell's value is turned into its display text.</summary>
    Public Enum ptGridFormatType
        Normal
        DateFormatShortTimeOnly
        DateFormatWithShortDate
        DecimalFormatByIBTPosition
        DecimalFormatFixed
        FixedFormatString
        NonPriceValueString
        NonPriceValueStringWithCurrency
        ProductPriceString
        ResourceDisplayString
        ResourceFormatString
        StrikePriceString
    End Enum

    ''' <summary>A control hosted in a dock window, which takes its caption from it; Changed is the workspace's.</summary>
    Public Interface IPTRadDockHostedControl
        Inherits Models.Workspace.IPersistence
        ReadOnly Property Title As String
        ReadOnly Property createdByWorkspaceLoad As Boolean
        Function CaptionText() As String
    End Interface

End Namespace
