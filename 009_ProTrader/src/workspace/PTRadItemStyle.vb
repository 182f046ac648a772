' Describes a Telerik item's look in two states, unselected and selected, each held as a
' PTRadControlFillStyleData, plus a shared border colour. Initialize works down into each fill
' style: the container first, then its font, then the font's fore colour, then each gradient and
' colour field. It defaults only the parts that are still Nothing, so a partly filled style keeps
' what it has. Reset runs Initialize so all those objects exist, then writes every default again.
' The two states differ only in gradient style, the two percentages, and the third and fourth back
' colours.
Namespace workspace
    Public Class PTRadItemStyle
        Implements IPTStyle

        Public borderColor As PTXmlColor
        Public unselectedStyle As PTRadControlFillStyleData
        Public selectedStyle As PTRadControlFillStyleData

        Public Sub Initialize() Implements IPTStyle.Initialize
            ' SystemColors follow the Windows colour scheme, so this default depends on the
            ' machine's settings at the moment it runs.
            If borderColor Is Nothing Then borderColor = New PTXmlColor(SystemColors.ControlDarkDark)

            If unselectedStyle Is Nothing Then unselectedStyle = New PTRadControlFillStyleData
            ' The font is checked separately from its container, because a fill style can exist
            ' while its font is still Nothing, for example after SetFrom from a source that has no
            ' font.
            If unselectedStyle.font Is Nothing Then
                unselectedStyle.font = New PTXmlFont
                ' The font is 8.25-point Arial, regular, with GDI character set 1 and not
                ' vertical. It is disposed as soon as SetFrom returns, so the PTXmlFont must not
                ' keep it.
                Using defaultFont As New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, 1, False)
                    unselectedStyle.font.SetFrom(defaultFont)
                End Using
            End If
            ' The fore colour lives inside PTXmlFont and is checked even when the font already
            ' existed, so a font that arrives without a colour still gets one.
            If unselectedStyle.font.foreColor Is Nothing Then unselectedStyle.font.foreColor = New PTXmlColor(SystemColors.ControlText)
            ' Is Nothing means "never set" here, so an explicit value is kept rather than
            ' replaced; for example, a gradientAngle of 0 stays 0 instead of becoming 90.
            If unselectedStyle.gradientStyle Is Nothing Then unselectedStyle.gradientStyle = Telerik.WinControls.GradientStyles.Solid
            If unselectedStyle.gradientAngle Is Nothing Then unselectedStyle.gradientAngle = 90
            If unselectedStyle.numberOfColors Is Nothing Then unselectedStyle.numberOfColors = 2
            If unselectedStyle.gradientPercentage Is Nothing Then unselectedStyle.gradientPercentage = 0.5
            If unselectedStyle.gradientPercentage2 Is Nothing Then unselectedStyle.gradientPercentage2 = 0.666
            If unselectedStyle.backColor Is Nothing Then unselectedStyle.backColor = New PTXmlColor(255, 224, 223, 227)
            If unselectedStyle.backColor2 Is Nothing Then unselectedStyle.backColor2 = New PTXmlColor(255, 249, 249, 249)
            If unselectedStyle.backColor3 Is Nothing Then unselectedStyle.backColor3 = New PTXmlColor(Color.Transparent)
            If unselectedStyle.backColor4 Is Nothing Then unselectedStyle.backColor4 = New PTXmlColor(Color.Transparent)

            If selectedStyle Is Nothing Then selectedStyle = New PTRadControlFillStyleData
            If selectedStyle.font Is Nothing Then
                selectedStyle.font = New PTXmlFont
                Using defaultFont As New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, 1, False)
                    selectedStyle.font.SetFrom(defaultFont)
                End Using
            End If
            If selectedStyle.font.foreColor Is Nothing Then selectedStyle.font.foreColor = New PTXmlColor(SystemColors.ControlText)
            If selectedStyle.gradientStyle Is Nothing Then selectedStyle.gradientStyle = Telerik.WinControls.GradientStyles.Linear
            If selectedStyle.gradientAngle Is Nothing Then selectedStyle.gradientAngle = 90
            If selectedStyle.numberOfColors Is Nothing Then selectedStyle.numberOfColors = 2
            If selectedStyle.gradientPercentage Is Nothing Then selectedStyle.gradientPercentage = 0.3
            If selectedStyle.gradientPercentage2 Is Nothing Then selectedStyle.gradientPercentage2 = 0.5
            If selectedStyle.backColor Is Nothing Then selectedStyle.backColor = New PTXmlColor(255, 224, 223, 227)
            If selectedStyle.backColor2 Is Nothing Then selectedStyle.backColor2 = New PTXmlColor(255, 249, 249, 249)
            If selectedStyle.backColor3 Is Nothing Then selectedStyle.backColor3 = New PTXmlColor(Color.WhiteSmoke)
            If selectedStyle.backColor4 Is Nothing Then selectedStyle.backColor4 = New PTXmlColor(255, 202, 202, 202)
        End Sub

        ''' <summary>
        ''' Initialize runs first so that none of the SetFrom calls below meet Nothing. The nullable
        ''' gradient values are plain assignments, while the font and colour objects are updated
        ''' through SetFrom rather than replaced. Every value must match Initialize, or a reset
        ''' style will differ from a newly initialised one.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            Initialize()

            borderColor.SetFrom(SystemColors.ControlDarkDark)

            Using defaultFont As New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, 1, False)
                unselectedStyle.font.SetFrom(defaultFont)
            End Using
            unselectedStyle.font.foreColor.SetFrom(SystemColors.ControlText)
            unselectedStyle.gradientStyle = Telerik.WinControls.GradientStyles.Solid
            unselectedStyle.gradientAngle = 90
            unselectedStyle.numberOfColors = 2
            unselectedStyle.gradientPercentage = 0.5
            unselectedStyle.gradientPercentage2 = 0.666
            unselectedStyle.backColor.SetFrom(255, 224, 223, 227)
            unselectedStyle.backColor2.SetFrom(255, 249, 249, 249)
            unselectedStyle.backColor3.SetFrom(Color.Transparent)
            unselectedStyle.backColor4.SetFrom(Color.Transparent)

            Using defaultFont As New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, 1, False)
                selectedStyle.font.SetFrom(defaultFont)
            End Using
            selectedStyle.font.foreColor.SetFrom(SystemColors.ControlText)
            selectedStyle.gradientStyle = Telerik.WinControls.GradientStyles.Linear
            selectedStyle.gradientAngle = 90
            selectedStyle.numberOfColors = 2
            selectedStyle.gradientPercentage = 0.3
            selectedStyle.gradientPercentage2 = 0.5
            selectedStyle.backColor.SetFrom(255, 224, 223, 227)
            selectedStyle.backColor2.SetFrom(255, 249, 249, 249)
            selectedStyle.backColor3.SetFrom(Color.WhiteSmoke)
            selectedStyle.backColor4.SetFrom(255, 202, 202, 202)
        End Sub
    End Class
End Namespace
