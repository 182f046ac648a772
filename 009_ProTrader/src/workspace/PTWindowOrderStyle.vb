' Holds the colours, label font and display flags for the order window, including the open and
' close ticket gradients, the data display, tabs, the contingent header and the order confirmation
' area. Initialize fills each colour or font field that is still Nothing with its default and
' leaves assigned values alone. It never touches the four Boolean flags, so those keep their field
' initialisers or whatever was assigned. Reset calls Initialize first so every object exists, then
' rewrites each one in place with SetFrom and also sets all four flags. Each default appears
' twice, once in Initialize and once in Reset, so a changed default must be edited in both places.
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Windows.Forms

Namespace workspace

Public Class PTWindowOrderStyle

    Implements IPTStyle

#Region "Order Window Fields"
    ''' <summary>
    ''' Gradient colours come in top and bottom pairs, one for each end of a vertical fill.
    ''' </summary>
    Public backColorOpenTicketTopGradientColor As PTXmlColor
    Public backColorOpenTicketBottomGradientColor As PTXmlColor
    Public backColorCloseTicketTopGradientColor As PTXmlColor
    Public backColorCloseTicketBottomGradientColor As PTXmlColor
    Public costSummaryPanelBackgroundColor As PTXmlColor
    Public costSummaryPanelBorderColor As PTXmlColor
    Public foreColorMainLabelText As PTXmlColor
    Public foreColorLegAnalyticsText As PTXmlColor
    Public backColorOrderControls As PTXmlColor
    Public backColorDataDisplayBorder As PTXmlColor
    Public backColorDataDisplayTopGradientColor As PTXmlColor
    Public backColorDataDisplayBottomGradientColor As PTXmlColor
    Public foreColorDataDisplayText As PTXmlColor
    Public backColorGroupBoxBorder As PTXmlColor
    Public backColorOuterBorder As PTXmlColor
    Public backColorTabPanelBorder As PTXmlColor
    Public backColorTabItemBorder As PTXmlColor
    Public backColorTabSelectedTopGradientColor As PTXmlColor
    Public backColorTabSelectedBottomGradientColor As PTXmlColor
    Public backColorTabUnselectedTopGradientColor As PTXmlColor
    Public backColorTabUnselectedBottomGradientColor As PTXmlColor
    Public contingentHeaderTopGradientColor As PTXmlColor
    Public contingentHeaderBottomGradientColor As PTXmlColor
    Public backColorAccountPanelBorder As PTXmlColor
    Public backColorIndicativeDepthButtonBorder As PTXmlColor
    Public backColorOrderConfirmation As PTXmlColor
    Public backColorOrderConfirmationDataBorder As PTXmlColor
    Public backColorOrderConfirmationDataList As PTXmlColor
    ''' <summary>
    ''' The only font in this style; its text colour lives in its own foreColor, not in a separate
    ''' field.
    ''' </summary>
    Public fontLabel As PTXmlFont
    Public showDottedLine As Boolean
    Public usePipsStyleForSellBuyButtons As Boolean
    Public showCommission As Boolean
    ''' <summary>
    ''' Only this flag starts True; the other three start False until Reset or a caller sets them.
    ''' </summary>
    Public showTradingImplications As Boolean = True
#End Region

    ''' <summary>
    ''' Initialize.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

        ' new version (4.2), initialize the style to default if it is not initialized 
        If (backColorOpenTicketTopGradientColor Is Nothing) Then
            ' Every field is tested separately, so a partly filled style keeps its values and
            ' gains only the missing ones.
            Me.backColorOpenTicketTopGradientColor = New PTXmlColor(Color.White)
        End If

        If (backColorOpenTicketBottomGradientColor Is Nothing) Then
            ' Some defaults are given as four numeric components, others as named colours or
            ' Color.FromArgb; Reset repeats each one in the same form.
            Me.backColorOpenTicketBottomGradientColor = New PTXmlColor(255, 240, 240, 240)
        End If

        If (backColorCloseTicketTopGradientColor Is Nothing) Then
            Me.backColorCloseTicketTopGradientColor = New PTXmlColor(Color.White)
        End If

        If (backColorCloseTicketBottomGradientColor Is Nothing) Then
            Me.backColorCloseTicketBottomGradientColor = New PTXmlColor(255, 207, 207, 207)
        End If

        If (costSummaryPanelBackgroundColor Is Nothing) Then
            Me.costSummaryPanelBackgroundColor = New PTXmlColor(255, 255, 255, 113)
        End If

        If (costSummaryPanelBorderColor Is Nothing) Then
            Me.costSummaryPanelBorderColor = New PTXmlColor(Color.Gray)
        End If

        If (foreColorMainLabelText Is Nothing) Then
            Me.foreColorMainLabelText = New PTXmlColor(Color.Black)
        End If

        If (foreColorLegAnalyticsText Is Nothing) Then
            Me.foreColorLegAnalyticsText = New PTXmlColor(Color.Navy)
        End If

        If (backColorOrderControls Is Nothing) Then
            Me.backColorOrderControls = New PTXmlColor(255, 245, 245, 245)
        End If

        If (backColorDataDisplayBorder Is Nothing) Then
            Me.backColorDataDisplayBorder = New PTXmlColor(Color.Black)
        End If

        If (backColorDataDisplayTopGradientColor Is Nothing) Then
            Me.backColorDataDisplayTopGradientColor = New PTXmlColor(255, 245, 245, 245)
        End If

        If (backColorDataDisplayBottomGradientColor Is Nothing) Then
            Me.backColorDataDisplayBottomGradientColor = New PTXmlColor(255, 211, 211, 211)
        End If

        If (foreColorDataDisplayText Is Nothing) Then
            Me.foreColorDataDisplayText = New PTXmlColor(Color.Black)
        End If

        If (backColorGroupBoxBorder Is Nothing) Then
            Me.backColorGroupBoxBorder = New PTXmlColor(255, 211, 211, 211)
        End If

        If (backColorOuterBorder Is Nothing) Then
            Me.backColorOuterBorder = New PTXmlColor(255, 169, 169, 169)
        End If

        If (backColorTabPanelBorder Is Nothing) Then
            Me.backColorTabPanelBorder = New PTXmlColor(255, 211, 211, 211)
        End If

        If (backColorTabItemBorder Is Nothing) Then
            Me.backColorTabItemBorder = New PTXmlColor(Color.Gray)
        End If

        If (backColorTabSelectedTopGradientColor Is Nothing) Then
            Me.backColorTabSelectedTopGradientColor = New PTXmlColor(Color.White)
        End If

        If (backColorTabSelectedBottomGradientColor Is Nothing) Then
            ' This group wraps a Color.FromArgb result, where the leading 255 is a fully opaque
            ' alpha.
            Me.backColorTabSelectedBottomGradientColor = New PTXmlColor(Color.FromArgb(255, 209, 209, 209))
        End If

        If (backColorTabUnselectedTopGradientColor Is Nothing) Then
            Me.backColorTabUnselectedTopGradientColor = New PTXmlColor(Color.FromArgb(255, 224, 223, 227))
        End If

        If (backColorTabUnselectedBottomGradientColor Is Nothing) Then
            ' Both ends of the unselected tab gradient get the same colour, so that fill shows as
            ' one flat colour.
            Me.backColorTabUnselectedBottomGradientColor = New PTXmlColor(Color.FromArgb(255, 224, 223, 227))
        End If

        If (contingentHeaderTopGradientColor Is Nothing) Then
            Me.contingentHeaderTopGradientColor = New PTXmlColor(Color.FromArgb(255, 239, 239, 243))
        End If

        If (contingentHeaderBottomGradientColor Is Nothing) Then
            Me.contingentHeaderBottomGradientColor = New PTXmlColor(Color.FromArgb(255, 210, 202, 216))
        End If

        If (backColorAccountPanelBorder Is Nothing) Then
            Me.backColorAccountPanelBorder = New PTXmlColor(Color.DarkGray)
        End If

        If (backColorIndicativeDepthButtonBorder Is Nothing) Then
            Me.backColorIndicativeDepthButtonBorder = New PTXmlColor(Color.FromArgb(255, 155, 177, 197))
        End If

        If (backColorOrderConfirmation Is Nothing) Then
            Me.backColorOrderConfirmation = New PTXmlColor(Color.LightGray)
        End If

        If (backColorOrderConfirmationDataBorder Is Nothing) Then
            Me.backColorOrderConfirmationDataBorder = New PTXmlColor(Color.FromArgb(255, 130, 135, 144))
        End If

        If (backColorOrderConfirmationDataList Is Nothing) Then
            Me.backColorOrderConfirmationDataList = New PTXmlColor(Color.White)
        End If

        ' initialize font label
        If (fontLabel Is Nothing) Then
            fontLabel = New PTXmlFont()
            ' 9.75-point Arial, larger than the 8.25-point tab fonts.
            Using defaultFont As New Font("Arial", 9.75)
                fontLabel.SetFrom(defaultFont)
            End Using
        End If

        ' Runs even when fontLabel was just created above, because a new PTXmlFont may have no
        ' foreColor.
        If (fontLabel.foreColor Is Nothing) Then
            fontLabel.foreColor = New PTXmlColor(Color.Black)
        End If

    End Sub

    ''' <summary>
    ''' Reset.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset

        ' Initialize first guarantees every colour and font field exists, because SetFrom is
        ' called on each one without a Nothing check.
        Initialize()
        Me.backColorOpenTicketTopGradientColor.SetFrom(Color.White)
        Me.backColorOpenTicketBottomGradientColor.SetFrom(255, 240, 240, 240)
        Me.backColorCloseTicketTopGradientColor.SetFrom(Color.White)
        Me.backColorCloseTicketBottomGradientColor.SetFrom(255, 207, 207, 207)
        Me.costSummaryPanelBackgroundColor.SetFrom(255, 255, 255, 113)
        Me.costSummaryPanelBorderColor.SetFrom(Color.Gray)
        Me.foreColorMainLabelText.SetFrom(Color.Black)
        Me.foreColorLegAnalyticsText.SetFrom(Color.Navy)
        Me.backColorOrderControls.SetFrom(255, 245, 245, 245)
        Me.backColorDataDisplayBorder.SetFrom(Color.Black)
        Me.backColorDataDisplayTopGradientColor.SetFrom(255, 245, 245, 245)
        Me.backColorDataDisplayBottomGradientColor.SetFrom(255, 211, 211, 211)
        Me.foreColorDataDisplayText.SetFrom(Color.Black)
        Me.backColorGroupBoxBorder.SetFrom(255, 211, 211, 211)
        Me.backColorOuterBorder.SetFrom(255, 169, 169, 169)
        Me.backColorTabPanelBorder.SetFrom(255, 211, 211, 211)
        Me.backColorTabItemBorder.SetFrom(Color.Gray)
        Me.backColorTabSelectedTopGradientColor.SetFrom(Color.White)
        Me.backColorTabSelectedBottomGradientColor.SetFrom(Color.FromArgb(255, 209, 209, 209))
        Me.backColorTabUnselectedTopGradientColor.SetFrom(Color.FromArgb(255, 224, 223, 227))
        Me.backColorTabUnselectedBottomGradientColor.SetFrom(Color.FromArgb(255, 224, 223, 227))
        Me.contingentHeaderTopGradientColor.SetFrom(Color.FromArgb(255, 239, 239, 243))
        Me.contingentHeaderBottomGradientColor.SetFrom(Color.FromArgb(255, 210, 202, 216))
        Me.backColorAccountPanelBorder.SetFrom(Color.DarkGray)
        Me.backColorIndicativeDepthButtonBorder.SetFrom(Color.FromArgb(255, 155, 177, 197))
        Me.backColorOrderConfirmation.SetFrom(Color.LightGray)
        Me.backColorOrderConfirmationDataBorder.SetFrom(Color.FromArgb(255, 130, 135, 144))
        Me.backColorOrderConfirmationDataList.SetFrom(Color.White)
        Using defaultFont As New Font("Arial", 9.75)
            Me.fontLabel.SetFrom(defaultFont)
        End Using
        Me.fontLabel.foreColor.SetFrom(Color.Black)
        ' Initialize never sets these flags, so Reset is the only place in this class that
        ' restores them.
        Me.showDottedLine = False
        Me.usePipsStyleForSellBuyButtons = False
        ' Reset turns commission display on even though the field starts as False.
        Me.showCommission = True
        Me.showTradingImplications = True

    End Sub

End Class

End Namespace
