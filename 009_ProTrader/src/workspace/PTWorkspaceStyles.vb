' Defines the root of the workspace style tree and the colour set for the risk manager.
' PTWorkspaceStyles holds one child style object per area as public fields, which the XML
' serializer maps to elements. Initialize creates any child that is still Nothing, has each child
' fill in its own missing defaults, and then hands the whole tree to the PTPresentationAdapters
' setters. Reset goes through Initialize, resets every child to its defaults and calls the same
' setters again, so the adapters receive a tree with no Nothing children. PTRiskManagerStyle
' follows the same Initialize and Reset pattern for its own colours.
Imports System.Xml.Serialization

Namespace workspace
''' <summary>
''' Colours for the risk manager, one PTXmlColor per field, stored under the tools.riskManager
''' element of the workspace styles.
''' </summary>
Public Class PTRiskManagerStyle
    Implements IPTStyle

    Public colorActual As PTXmlColor
    Public colorSimulated As PTXmlColor
    Public colorCombined As PTXmlColor

    Public currentColor As PTXmlColor
    Public modifiedColor As PTXmlColor

    ''' <summary>
    ''' Sets a default only on fields still Nothing: simulated black, actual and current blue,
    ''' combined and modified red.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

        If colorSimulated Is Nothing Then
            colorSimulated = New PTXmlColor(System.Drawing.Color.Black)
        End If

        If colorActual Is Nothing Then
            colorActual = New PTXmlColor(System.Drawing.Color.Blue)
        End If

        If colorCombined Is Nothing Then
            colorCombined = New PTXmlColor(System.Drawing.Color.Red)
        End If

        If currentColor Is Nothing Then
            currentColor = New PTXmlColor(System.Drawing.Color.Blue)
        End If

        If modifiedColor Is Nothing Then
            modifiedColor = New PTXmlColor(System.Drawing.Color.Red)
        End If

    End Sub

    Public Sub Reset() Implements IPTStyle.Reset
        ' Creates any missing colour first so the SetFrom calls below never reach Nothing. The
        ' existing objects are then overwritten in place with the same defaults Initialize uses.
        Initialize()
        colorSimulated.SetFrom(System.Drawing.Color.Black)
        colorActual.SetFrom(System.Drawing.Color.Blue)
        colorCombined.SetFrom(System.Drawing.Color.Red)
        currentColor.SetFrom(System.Drawing.Color.Blue)
        modifiedColor.SetFrom(System.Drawing.Color.Red)
    End Sub
End Class

''' <summary>
''' Root style object for the workspace. Each child field exposes Initialize and Reset, which this
''' class calls in field order.
''' </summary>
Public Class PTWorkspaceStyles
    Implements IPTStyle

    Public mainForm As PTMainFormStyle
    Public window As PTWindowStyle
    Public grid As PTGridStyle
    Public cashCntrl As PTCashCntrlStyle
    Public quoteView As PTPricesViewStyle
    Public priceChange As PTPriceChangeStyle
    Public marginLevel As PTMarginLevelStyle
    Public orderForm As PTWindowOrderStyle
    Public tabStyle As PTTabStyle
    Public newTransaction As PTNewTransactionStyle
    Public priceAlerts As PTPriceAlertStyle
    ''' <summary>
    ''' The XML element is named chartCntrl rather than after the field, so renaming the field keeps
    ''' existing style files loadable. Changing the attribute text would stop the chartCntrl
    ''' elements in existing files from mapping to this field.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("chartCntrl")> Public chatCntrl As PTChatCntrlStyle
    Public chart As PTChartStyle
    Public fxChart As PTFXChartStyle
    Public optionMap As PTOptionMapStyle
    Public radTabStrip As PTRadTabStripStyle
    Public radItem As PTRadItemStyle
    Public dockWindow As PTDockWindowStyle
    Public calendar As PTCalendarStyle
    Public datePicker As PTDatePickerStyle
    ''' <summary>
    ''' Serialized as the element tools.riskManager, so the same rule about renaming applies as for
    ''' chatCntrl.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("tools.riskManager")> Public riskManagerStyle As PTRiskManagerStyle

    Private mChanged As Boolean
    ''' <summary>
    ''' Marked XmlIgnore, so the flag is never written to or read from style files, and neither
    ''' Initialize nor Reset changes it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property changed As Boolean
        Get
            Return mChanged
        End Get
        Set(value As Boolean)
            mChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Works in three passes. It creates any missing children, then initializes every child, then
    ''' passes the finished tree to the presentation adapters.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If mainForm Is Nothing Then
            mainForm = New PTMainFormStyle()
        End If

        If window Is Nothing Then
            window = New PTWindowStyle()
        End If

        If grid Is Nothing Then
            grid = New PTGridStyle()
        End If

        If cashCntrl Is Nothing Then
            cashCntrl = New PTCashCntrlStyle()
        End If

        If quoteView Is Nothing Then
            quoteView = New PTPricesViewStyle()
        End If

        If priceChange Is Nothing Then
            priceChange = New PTPriceChangeStyle()
        End If

        If marginLevel Is Nothing Then
            marginLevel = New PTMarginLevelStyle()
        End If

        If orderForm Is Nothing Then
            orderForm = New PTWindowOrderStyle()
        End If

        If tabStyle Is Nothing Then
            tabStyle = New PTTabStyle()
        End If

        If newTransaction Is Nothing Then
            newTransaction = New PTNewTransactionStyle()
        End If
        If priceAlerts Is Nothing Then
            priceAlerts = New PTPriceAlertStyle()
        End If
        If chatCntrl Is Nothing Then
            chatCntrl = New PTChatCntrlStyle()
        End If

        If chart Is Nothing Then
            chart = New PTChartStyle()
        End If

        If fxChart Is Nothing Then
            fxChart = New PTFXChartStyle()
        End If

        If optionMap Is Nothing Then
            optionMap = New PTOptionMapStyle()
        End If

        If radTabStrip Is Nothing Then
            radTabStrip = New PTRadTabStripStyle()
        End If

        If radItem Is Nothing Then
            radItem = New PTRadItemStyle()
        End If

        If (dockWindow Is Nothing) Then
            dockWindow = New PTDockWindowStyle()
        End If

        If calendar Is Nothing Then
            calendar = New PTCalendarStyle()
        End If

        If datePicker Is Nothing Then
            datePicker = New PTDatePickerStyle()
        End If

        If riskManagerStyle Is Nothing Then riskManagerStyle = New PTRiskManagerStyle()

        ' Runs for every child, including those just loaded from XML, so values missing inside a
        ' loaded child also receive defaults.
        mainForm.Initialize()
        window.Initialize()
        grid.Initialize()
        cashCntrl.Initialize()
        quoteView.Initialize()
        priceChange.Initialize()
        marginLevel.Initialize()
        orderForm.Initialize()
        tabStyle.Initialize()
        newTransaction.Initialize()
        priceAlerts.Initialize()
        chatCntrl.Initialize()
        chart.Initialize()
        fxChart.Initialize()
        optionMap.Initialize()
        radTabStrip.Initialize()
        radItem.Initialize()
        dockWindow.Initialize()
        calendar.Initialize()
        datePicker.Initialize()
        riskManagerStyle.Initialize()

        ' The adapters are called last, after every child exists and has been initialized, and
        ' each one receives the whole tree as Me.
        Utilities.PTPresentationAdapters.SetQuoteBottonStyle(Me)
        Utilities.PTPresentationAdapters.SetOptionQuoteStyle(Me)
        Utilities.PTPresentationAdapters.SetQuoteViewStyle(Me)
        Utilities.PTPresentationAdapters.SetOrderFormStyle(Me)
        Utilities.PTPresentationAdapters.SetOptionMapStyle(Me)
        Utilities.PTPresentationAdapters.SetCalendarStyle(Me)
        Utilities.PTPresentationAdapters.SetWindowStyle(Me)
        Utilities.PTPresentationAdapters.SetMainFormStyle(Me)
    End Sub

    ''' <summary>
    ''' Returns the whole tree to its defaults.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        ' Makes sure every child exists before the Reset calls below. It also runs the adapter
        ' setters once with the values as they were before the reset, and they run again at the
        ' end.
        Initialize()

        mainForm.Reset()
        window.Reset()
        grid.Reset()
        cashCntrl.Reset()
        quoteView.Reset()
        priceChange.Reset()
        marginLevel.Reset()
        orderForm.Reset()
        tabStyle.Reset()
        newTransaction.Reset()
        priceAlerts.Reset()
        chatCntrl.Reset()
        chart.Reset()
        fxChart.Reset()
        optionMap.Reset()
        radTabStrip.Reset()
        radItem.Reset()
        dockWindow.Reset()
        calendar.Reset()
        datePicker.Reset()
        riskManagerStyle.Reset()

        ' Called again so the adapters receive the defaults just set by the child Reset calls, not
        ' the values they saw during Initialize.
        Utilities.PTPresentationAdapters.SetQuoteBottonStyle(Me)
        Utilities.PTPresentationAdapters.SetOptionQuoteStyle(Me)
        Utilities.PTPresentationAdapters.SetQuoteViewStyle(Me)
        Utilities.PTPresentationAdapters.SetOrderFormStyle(Me)
        Utilities.PTPresentationAdapters.SetOptionMapStyle(Me)
        Utilities.PTPresentationAdapters.SetCalendarStyle(Me)
        Utilities.PTPresentationAdapters.SetWindowStyle(Me)
        Utilities.PTPresentationAdapters.SetMainFormStyle(Me)

    End Sub
End Class


End Namespace
