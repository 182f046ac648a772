' Holds a set of colour settings and one font as public fields, and gives them defaults through
' the IPTStyle pair Initialize and Reset. Initialize creates an object only for a field that is
' still Nothing, so any value already present survives it, while Reset forces every field back to
' its default. Reset calls Initialize first so that each field exists before its value is
' overwritten through SetFrom on that same instance. The default values are written out twice,
' once in each method, so the two lists must be changed together.
Namespace workspace
    Public Class PTOptionMapStyle
        Implements IPTStyle

        ''' <summary>
        ''' Every field stays Nothing until something assigns it or Initialize runs, so code that
        ''' reads these fields should run after Initialize or Reset.
        ''' </summary>
        Public backgroundTopGradientColor As PTXmlColor
        Public backgroundBottomGradientColor As PTXmlColor
        Public gridForegroundColor As PTXmlColor
        Public gridBackgroundColor As PTXmlColor
        Public gridColumnBackgroundColor As PTXmlColor
        Public gridCellHeaderForegroundColor As PTXmlColor
        Public gridCellHeader2ForegroundColor As PTXmlColor
        Public headerRowForegroundColor As PTXmlColor
        Public headerRowBackgroundColor As PTXmlColor
        Public headerCellForegroundColor As PTXmlColor
        Public headerCellBackgroundColor As PTXmlColor
        Public rowForegroundColor As PTXmlColor
        Public rowBackgroundColor As PTXmlColor
        Public rowBorderColor As PTXmlColor
        Public cellForegroundColor As PTXmlColor
        Public cellBackgroundColor As PTXmlColor
        Public cellMainTextColor As PTXmlColor
        Public productTextForegroundColor As PTXmlColor
        Public openPositionsCheckBoxForegroundColor As PTXmlColor
        Public openPositionsCheckBoxBackgroundColor As PTXmlColor
        Public pendingOrdersCheckBoxForegroundColor As PTXmlColor
        Public pendingOrdersCheckBoxBackgroundColor As PTXmlColor
        Public axesCheckBoxForegroundColor As PTXmlColor
        Public axesCheckBoxBackgroundColor As PTXmlColor
        Public useMidpointCheckBoxForegroundColor As PTXmlColor
        Public useMidpointCheckBoxBackgroundColor As PTXmlColor
        Public orderStatusBorderColor As PTXmlColor
        ''' <summary>
        ''' Unlike the fonts in PTRadItemStyle and PTRadTabStripStyle, this font is given no fore
        ''' colour default here.
        ''' </summary>
        Public textBlock As PTXmlFont

        ''' <summary>
        ''' Each field is tested on its own, so a style with only some fields set gets defaults for
        ''' the gaps and keeps the rest. A second call changes nothing, because by then no field is
        ''' Nothing.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize
            If textBlock Is Nothing Then
                textBlock = New PTXmlFont
                ' The temporary Font is disposed when the Using block ends, right after SetFrom,
                ' so textBlock must not keep a reference to it. The value 9.25 is the em size in
                ' points, the unit this Font constructor uses by default.
                Using defaultFont As New Font("Tahoma", 9.25)
                    textBlock.SetFrom(defaultFont)
                End Using
            End If

            If backgroundTopGradientColor Is Nothing Then backgroundTopGradientColor = New PTXmlColor(Color.White)
            If backgroundBottomGradientColor Is Nothing Then backgroundBottomGradientColor = New PTXmlColor(Color.WhiteSmoke)

            If gridForegroundColor Is Nothing Then gridForegroundColor = New PTXmlColor(Color.White)
            If gridBackgroundColor Is Nothing Then gridBackgroundColor = New PTXmlColor(Color.Black)
            If gridColumnBackgroundColor Is Nothing Then gridColumnBackgroundColor = New PTXmlColor(Color.Black)

            If gridCellHeaderForegroundColor Is Nothing Then gridCellHeaderForegroundColor = New PTXmlColor(Color.White)
            If gridCellHeader2ForegroundColor Is Nothing Then gridCellHeader2ForegroundColor = New PTXmlColor(Color.White)

            If headerRowForegroundColor Is Nothing Then headerRowForegroundColor = New PTXmlColor(Color.White)
            If headerRowBackgroundColor Is Nothing Then headerRowBackgroundColor = New PTXmlColor(Color.Black)
            If headerCellForegroundColor Is Nothing Then headerCellForegroundColor = New PTXmlColor(Color.White)
            If headerCellBackgroundColor Is Nothing Then headerCellBackgroundColor = New PTXmlColor(Color.Black)

            If rowForegroundColor Is Nothing Then rowForegroundColor = New PTXmlColor(Color.White)
            If rowBackgroundColor Is Nothing Then rowBackgroundColor = New PTXmlColor(Color.Black)
            If rowBorderColor Is Nothing Then rowBorderColor = New PTXmlColor(255, 179, 179, 179)
            If cellForegroundColor Is Nothing Then cellForegroundColor = New PTXmlColor(Color.White)
            If cellBackgroundColor Is Nothing Then cellBackgroundColor = New PTXmlColor(Color.Black)
            If cellMainTextColor Is Nothing Then cellMainTextColor = New PTXmlColor(Color.DarkGreen)

            If productTextForegroundColor Is Nothing Then productTextForegroundColor = New PTXmlColor(Color.Black)

            If openPositionsCheckBoxForegroundColor Is Nothing Then openPositionsCheckBoxForegroundColor = New PTXmlColor(Color.Gold)
            If openPositionsCheckBoxBackgroundColor Is Nothing Then openPositionsCheckBoxBackgroundColor = New PTXmlColor(Color.LawnGreen)
            If pendingOrdersCheckBoxForegroundColor Is Nothing Then pendingOrdersCheckBoxForegroundColor = New PTXmlColor(Color.Gold)
            If pendingOrdersCheckBoxBackgroundColor Is Nothing Then pendingOrdersCheckBoxBackgroundColor = New PTXmlColor(Color.Aqua)
            If axesCheckBoxForegroundColor Is Nothing Then axesCheckBoxForegroundColor = New PTXmlColor(Color.Gold)
            If axesCheckBoxBackgroundColor Is Nothing Then axesCheckBoxBackgroundColor = New PTXmlColor(Color.Gold)
            If useMidpointCheckBoxForegroundColor Is Nothing Then useMidpointCheckBoxForegroundColor = New PTXmlColor(Color.Black)
            If useMidpointCheckBoxBackgroundColor Is Nothing Then useMidpointCheckBoxBackgroundColor = New PTXmlColor(Color.LawnGreen)

            If orderStatusBorderColor Is Nothing Then orderStatusBorderColor = New PTXmlColor(Color.DarkGray)
        End Sub

        ''' <summary>
        ''' Because Initialize runs first, no field is Nothing when the SetFrom calls below reach
        ''' it. Every field is then overwritten, including any that Initialize has just defaulted.
        ''' The existing objects are updated through SetFrom rather than replaced with New, so
        ''' anything already holding one of these colours or the font still points at the same
        ''' instance.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            Initialize()

            ' A fresh Font is built for this call and disposed after SetFrom returns, the same way
            ' as in Initialize.
            Using defaultFont As New Font("Tahoma", 9.25)
                textBlock.SetFrom(defaultFont)
            End Using

            ' These values mirror Initialize one for one. If a default is changed in only one of
            ' the two methods, a newly initialised style will differ from a reset one.
            backgroundTopGradientColor.SetFrom(Color.White)
            backgroundBottomGradientColor.SetFrom(Color.WhiteSmoke)

            gridForegroundColor.SetFrom(Color.White)
            gridBackgroundColor.SetFrom(Color.Black)
            gridColumnBackgroundColor.SetFrom(Color.Black)

            gridCellHeaderForegroundColor.SetFrom(Color.White)
            gridCellHeader2ForegroundColor.SetFrom(Color.White)

            headerRowForegroundColor.SetFrom(Color.White)
            headerRowBackgroundColor.SetFrom(Color.Black)

            headerCellForegroundColor.SetFrom(Color.White)
            headerCellBackgroundColor.SetFrom(Color.Black)

            rowForegroundColor.SetFrom(Color.White)
            rowBackgroundColor.SetFrom(Color.Black)
            rowBorderColor.SetFrom(255, 179, 179, 179)
            cellForegroundColor.SetFrom(Color.White)
            cellBackgroundColor.SetFrom(Color.Black)
            cellMainTextColor.SetFrom(Color.DarkGreen)

            productTextForegroundColor.SetFrom(Color.Black)

            openPositionsCheckBoxForegroundColor.SetFrom(Color.Gold)
            openPositionsCheckBoxBackgroundColor.SetFrom(Color.LawnGreen)
            pendingOrdersCheckBoxForegroundColor.SetFrom(Color.Gold)
            pendingOrdersCheckBoxBackgroundColor.SetFrom(Color.Aqua)
            axesCheckBoxForegroundColor.SetFrom(Color.Gold)
            axesCheckBoxBackgroundColor.SetFrom(Color.Gold)
            useMidpointCheckBoxForegroundColor.SetFrom(Color.Black)
            useMidpointCheckBoxBackgroundColor.SetFrom(Color.LawnGreen)

            orderStatusBorderColor.SetFrom(Color.DarkGray)
        End Sub
    End Class
End Namespace
