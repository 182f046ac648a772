Imports Telerik.WinControls

Namespace workspace
    ''' <summary>
    ''' Title bar fills of the dock windows, selected and unselected, for docked, floating and
    ''' auto-hidden windows, and the colour of the splitters between them. Initialize gives a
    ''' default to each value a loaded file left out; Reset to all of them.
    ''' </summary>
    Public Class PTDockWindowStyle
        Implements IPTStyle

        Public dockedSelectedStyle As PTRadControlFillStyleData
        Public dockedUnselectedStyle As PTRadControlFillStyleData
        Public floatingSelectedStyle As PTRadControlFillStyleData
        Public floatingUnselectedStyle As PTRadControlFillStyleData
        Public autoHideSelectedStyle As PTRadControlFillStyleData
        Public autoHideUnselectedStyle As PTRadControlFillStyleData
        Public splitterBackColor As PTXmlColor

        Public Sub Initialize() Implements IPTStyle.Initialize
            SetDefaults(False)
        End Sub

        Public Sub Reset() Implements IPTStyle.Reset
            SetDefaults(True)
        End Sub

        Private Sub SetDefaults(ByVal all As Boolean)
            SetDefault(dockedSelectedStyle, True, all)
            SetDefault(dockedUnselectedStyle, False, all)
            SetDefault(floatingSelectedStyle, True, all)
            SetDefault(floatingUnselectedStyle, False, all)
            SetDefault(autoHideSelectedStyle, True, all)
            SetDefault(autoHideUnselectedStyle, False, all)
            If splitterBackColor Is Nothing Then splitterBackColor = New PTXmlColor(255, 224, 223, 227)
            If all Then splitterBackColor.SetFrom(255, 224, 223, 227)
        End Sub

        ''' <summary>A selected title bar is a blue gradient with white text, an unselected one plain grey.</summary>
        Private Shared Sub SetDefault(ByRef fill As PTRadControlFillStyleData, ByVal selected As Boolean, ByVal all As Boolean)
            If fill Is Nothing Then fill = New PTRadControlFillStyleData
            With fill
                If all OrElse .font Is Nothing Then
                    If .font Is Nothing Then .font = New PTXmlFont
                    Using defaultFont As New Font("Arial", 8.25, If(selected, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
                        .font.SetFrom(defaultFont)
                    End Using
                End If
                PTXmlColor.SetDefault(.font.foreColor, If(selected, Color.White, SystemColors.ControlText), all)
                PTXmlColor.SetDefault(.backColor, If(selected, Color.FromArgb(255, 84, 130, 190), Color.FromArgb(255, 224, 223, 227)), all)
                PTXmlColor.SetDefault(.backColor2, If(selected, Color.FromArgb(255, 51, 94, 158), Color.FromArgb(255, 249, 249, 249)), all)
                PTXmlColor.SetDefault(.backColor3, Color.Transparent, all)
                PTXmlColor.SetDefault(.backColor4, Color.Transparent, all)
                If all OrElse .gradientStyle Is Nothing Then .gradientStyle = If(selected, GradientStyles.Linear, GradientStyles.Solid)
                If all OrElse .gradientAngle Is Nothing Then .gradientAngle = 90
                If all OrElse .numberOfColors Is Nothing Then .numberOfColors = 2
                If all OrElse .gradientPercentage Is Nothing Then .gradientPercentage = 0.5
                If all OrElse .gradientPercentage2 Is Nothing Then .gradientPercentage2 = 0.666
            End With
        End Sub
    End Class
End Namespace
