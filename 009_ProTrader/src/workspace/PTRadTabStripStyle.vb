' Describes a Telerik tab strip's back colour and the fill held in emptyStyle, using the same
' defaulting of only the missing parts as the other style classes. Reset handles the two
' differently: it discards emptyStyle so that Initialize rebuilds it from scratch, but it keeps
' the backColor object and rewrites its value.
Namespace workspace
    Public Class PTRadTabStripStyle
        Implements IPTStyle

        Public backColor As PTXmlColor
        Public emptyStyle As PTRadControlFillStyleData

        Public Sub Initialize() Implements IPTStyle.Initialize
            If backColor Is Nothing Then backColor = New PTXmlColor(255, 224, 223, 227)

            If emptyStyle Is Nothing Then emptyStyle = New PTRadControlFillStyleData
            If emptyStyle.font Is Nothing Then
                emptyStyle.font = New PTXmlFont
                Using defaultFont As New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, 1, False)
                    emptyStyle.font.SetFrom(defaultFont)
                End Using
            End If
            If emptyStyle.font.foreColor Is Nothing Then emptyStyle.font.foreColor = New PTXmlColor(SystemColors.ControlText)

            If emptyStyle.gradientStyle Is Nothing Then emptyStyle.gradientStyle = Telerik.WinControls.GradientStyles.Solid
            If emptyStyle.gradientAngle Is Nothing Then emptyStyle.gradientAngle = 90
            ' This fill defaults to four colours, where both fills in PTRadItemStyle default to
            ' two.
            If emptyStyle.numberOfColors Is Nothing Then emptyStyle.numberOfColors = 4
            If emptyStyle.gradientPercentage Is Nothing Then emptyStyle.gradientPercentage = 0.2101597
            If emptyStyle.gradientPercentage2 Is Nothing Then emptyStyle.gradientPercentage2 = 0.2323962
            If emptyStyle.backColor Is Nothing Then emptyStyle.backColor = New PTXmlColor(255, 249, 249, 249)
            If emptyStyle.backColor2 Is Nothing Then emptyStyle.backColor2 = New PTXmlColor(Color.Transparent)
            If emptyStyle.backColor3 Is Nothing Then emptyStyle.backColor3 = New PTXmlColor(Color.Transparent)
            If emptyStyle.backColor4 Is Nothing Then emptyStyle.backColor4 = New PTXmlColor(Color.Transparent)
        End Sub

        Public Sub Reset() Implements IPTStyle.Reset
            ' After the reference is dropped, any code still holding the old emptyStyle object
            ' keeps its old values. backColor is not cleared, so Initialize leaves an existing one
            ' alone, and the SetFrom below restores its value once Initialize has made sure it
            ' exists.
            emptyStyle = Nothing
            Initialize()
            backColor.SetFrom(255, 224, 223, 227)
        End Sub
    End Class
End Namespace
