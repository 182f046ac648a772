' Shows price bars in a ChartFX chart whose data source is a DataTable. A Financial extension maps
' that table's open, high, low and close columns to price series. Rows arrive through AddData. For
' real-time work, callers edit the snapshot from UpdatesDT, then SyncUpdateswithChartData merges
' it back into the bound table under m_lock. Colors and fonts come from the workspace style
' settings: UpdateStyle reapplies them to the price display, every study and every drawing held in
' mDrawingFeaturesByType.
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Financial
Imports ChartFX.WinForms.Annotation


Namespace Controls


Public Class PTChartFX
    Inherits Chart

    Public Enum MouseDragDrawings As Integer
        Draging = 0
        DrawingGann = 1
        DrawingFibonacciArcs = 2
        DrawingFibonacciFan = 3
        DrawingFibonacciRetracements = 4
        DrawingFibonacciTimeZones = 5
        DrawingMidpointTirone = 6
        DrawingMeanTirone = 7
        DrawingSpeedResistanceLines = 8
        DrawingQuadrantLines = 9
        TrendLine = 10
        AnnotationText = 11
        AnnotationBallon = 12
        AnnotationArrow = 13
    End Enum

    ''' <summary>
    ''' Bound to the chart as its DataSource. Its column order matters because the series indices
    ''' set in InitializeFinancial count its Value fields in order.
    ''' </summary>
    Private m_dtFinancial As New DataTable
    ''' <summary>
    ''' Pending snapshot made by UpdatesDT. Nothing means no updates are pending. ResetData and
    ''' SyncUpdateswithChartData both set it back to Nothing.
    ''' </summary>
    Private m_dtUpdates As DataTable
    ''' <summary>
    ''' Guards swapping and merging of the two tables. AddData and HasData read or write
    ''' m_dtFinancial without it.
    ''' </summary>
    Private m_lock As New Object

    Private mChartFXFinancial As ChartFX.WinForms.Financial.Financial
    Private mChartAnnotations As New Annotations
    ''' <summary>
    ''' Holds drawings added through AddDrawing, grouped by type, so UpdateStyle can restyle them
    ''' later. ClearDrawings empties it together with the chart's drawing list.
    ''' </summary>
    Private mDrawingFeaturesByType As New Dictionary(Of AnalyticalDrawing, List(Of DrawingFeature))
    Public Sub New()
        MyBase.New()

        ' This creates a financial object
        mChartFXFinancial = New ChartFX.WinForms.Financial.Financial()
        ' Attaches the Financial extension to this chart before the fields and series bindings are
        ' set up below.
        mChartFXFinancial.Chart = Me

        ' The table columns must exist before the field maps refer to them, and both come before
        ' DataSource is assigned.
        InitializeFinacialDataTable()
        InitializeFinancial()
        ' bind our datatable to the Chart
        MyBase.DataSource = m_dtFinancial


        Initialize()
    End Sub

    ''' <summary>
    ''' Column names must match the FieldMap names in InitializeFinancial exactly.
    ''' </summary>
    Private Sub InitializeFinacialDataTable()
        m_dtFinancial.Columns.Add(New DataColumn("Date", Type.GetType("System.DateTime")))
        m_dtFinancial.Columns.Add(New DataColumn("Open", Type.GetType("System.Double")))
        m_dtFinancial.Columns.Add(New DataColumn("High", Type.GetType("System.Double")))
        m_dtFinancial.Columns.Add(New DataColumn("Low", Type.GetType("System.Double")))
        m_dtFinancial.Columns.Add(New DataColumn("Close", Type.GetType("System.Double")))
        m_dtFinancial.Columns.Add(New DataColumn("OpenDate", Type.GetType("System.DateTime")))
    End Sub

    ''' <summary>
    ''' Date is the X value and OpenDate is NotUsed. The four Value fields, in the order added, give
    ''' series 0 to 3, and the Open/High/Low/Close binding below relies on that numbering.
    ''' </summary>
    Private Sub InitializeFinancial()
        ' create our fields
        DataSourceSettings.Fields.Add(New FieldMap("Date", FieldUsage.XValue))
        DataSourceSettings.Fields.Add(New FieldMap("Open", FieldUsage.Value))
        DataSourceSettings.Fields.Add(New FieldMap("High", FieldUsage.Value))
        DataSourceSettings.Fields.Add(New FieldMap("Low", FieldUsage.Value))
        DataSourceSettings.Fields.Add(New FieldMap("Close", FieldUsage.Value))
        DataSourceSettings.Fields.Add(New FieldMap("OpenDate", FieldUsage.NotUsed))
        ' bind our open, high, low and close series to the datatable
        mChartFXFinancial.DataBindingSettings.LowSeries = 2
        mChartFXFinancial.DataBindingSettings.OpenSeries = 0
        mChartFXFinancial.DataBindingSettings.CloseSeries = 3
        mChartFXFinancial.DataBindingSettings.HighSeries = 1
        ' All four bound series are prices, so none of them is read as volume.
        mChartFXFinancial.DataBindingSettings.Default4SeriesHaveVolume = False
        mChartFXFinancial.ShowPanesTitle = ChartFX.WinForms.Financial.ShowPanesTitle.SinglePane
    End Sub
    Private Sub Initialize()
        ExtraStyle = ExtraStyle Or ChartStyles.AutoScrollOptimized
        AxisX.Style = AxisX.Style Or AxisStyles.ExtraLabel
        ' Registers the annotations extension so objects added through ChartAnnotations are drawn
        ' on this chart.
        Extensions.Add(mChartAnnotations)
    End Sub

    ''' <summary>
    ''' Maps a mouse X to a point index. It clamps the offset from the main pane's left edge to the
    ''' pane width, divides by PixelsPerUnit, truncates, then clamps to the point range. For
    ''' example, pane X 50, PixelsPerUnit 8 and x 93 give an offset of 43, then 5.375, so index 5.
    ''' With no points the upper clamp yields -1.
    ''' </summary>
    Public Function ComputeXAxisDataIndexFromPixel(ByVal x As Integer) As Integer
        Dim nSize As System.Drawing.Rectangle = Me.MainPane.BoundingRectangle
        Dim nTotal As Double = Me.AxisX.Max - Me.AxisX.Min
        Dim mDelta As Integer = x - nSize.X
        If mDelta < 0 Then mDelta = 0
        If mDelta > nSize.Width Then mDelta = nSize.Width
        Dim mIndex As Integer = CInt(Fix(mDelta / Me.AxisX.PixelsPerUnit))
        If mIndex < 0 Then mIndex = 0
        If mIndex > Me.Data.Points - 1 Then mIndex = Me.Data.Points - 1
        Return mIndex
    End Function

    Public ReadOnly Property ChartFXFinancial() As Chartfx.WinForms.Financial.Financial
        Get
            Return mChartFXFinancial
        End Get
    End Property

    ''' <summary>
    ''' Empties the bound table and drops any pending snapshot, so the next UpdatesDT call copies
    ''' the now-empty table.
    ''' </summary>
    Public Sub ResetData()
        SyncLock m_lock
            m_dtFinancial.Clear()
            m_dtUpdates = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' True when the bound table has at least one row. It does not take m_lock.
    ''' </summary>
    Public Function HasData()
        If m_dtFinancial.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Appends one row from the price data without locking and without checking for a duplicate
    ''' date. OpenDate is always filled with DateTime.MinValue.
    ''' </summary>
    Public Sub AddData(ByVal curCP As FxBPricesInterfaces.ICompanyPrices)
        Dim row As System.Data.DataRow
        row = m_dtFinancial.NewRow()
        row("Date") = curCP.Prices.TradeDate
        row("Open") = curCP.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.ePriceOpen)
        row("High") = curCP.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.ePriceHigh)
        row("Low") = curCP.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.ePriceLow)
        row("Close") = curCP.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.ePriceClose)
        row("OpenDate") = DateTime.MinValue
        m_dtFinancial.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' The first access after a reset or sync copies the bound table's schema and rows. Later
    ''' accesses return that same copy, so callers can build up updates without touching the chart's
    ''' data.
    ''' </summary>
    Public ReadOnly Property UpdatesDT() As DataTable
        Get
            SyncLock m_lock
                If m_dtUpdates Is Nothing Then
                    m_dtUpdates = m_dtFinancial.Copy
                End If
                Return m_dtUpdates
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Finds the bound row whose Date equals the first update row's Date; rowIndex is how far the
    ''' update window has moved ahead. It drops that many leading rows, replaces the last row, then
    ''' appends the rowIndex newest update rows. For example, 5 update rows with rowIndex 2 replace
    ''' the last row with update row 2 and append update rows 3 and 4.
    ''' </summary>
    Public Sub SyncUpdateswithChartData()
        SyncLock m_lock
            If m_dtUpdates Is Nothing Then
                Return
            End If

            If m_dtFinancial.Rows.Count > 0 AndAlso m_dtUpdates.Rows.Count > 0 Then
                Dim rowIndex As Integer = 0

                ' adjust timeshift of realtime operations (now - history) to match
                While rowIndex < m_dtFinancial.Rows.Count AndAlso Not m_dtFinancial.Rows(rowIndex)("Date").Equals(m_dtUpdates.Rows(0)("Date"))
                    rowIndex += 1
                End While
                ' The first update date is absent from the chart data, so there is nothing to
                ' align with. The updates are discarded unapplied.
                If rowIndex >= m_dtFinancial.Rows.Count Then
                    m_dtUpdates = Nothing
                    Return
                End If
                For i As Integer = 1 To rowIndex
                    m_dtFinancial.Rows(0).Delete()
                Next

                ' remove current row and replace its value with last update value
                m_dtFinancial.Rows.RemoveAt(m_dtFinancial.Rows.Count - 1)
                ' Update row Count-(rowIndex+1) is the one aligned with the chart's last row once
                ' the window has shifted.
                m_dtFinancial.Rows.Add(m_dtUpdates.Rows(m_dtUpdates.Rows.Count - (rowIndex + 1)).ItemArray)

                ' apply missing updates
                If rowIndex > 0 Then
                    For i As Integer = 0 To rowIndex - 1
                        m_dtFinancial.Rows.Add(m_dtUpdates.Rows(m_dtUpdates.Rows.Count - rowIndex + i).ItemArray)
                    Next
                End If
            End If

            ' Reached on every non-empty path, so each sync consumes the snapshot and the next
            ' UpdatesDT copies afresh.
            m_dtUpdates = Nothing
        End SyncLock
    End Sub

    Public ReadOnly Property ChartAnnotations() As Annotations
        Get
            Return mChartAnnotations
        End Get
    End Property

    ''' <summary>
    ''' Reads the current workspace styles on each call, so it must be called again after they
    ''' change. Studies and drawings added later get their style when AddStudy and AddDrawing add
    ''' them.
    ''' </summary>
    Public Sub UpdateStyle()
        Dim chartStyle = ProTrader.Main.Main.workspace.styles.chart
        Dim bgcGradient As New ChartFX.WinForms.Adornments.GradientBackground(ChartFX.WinForms.Adornments.GradientType.VerticalCentered)
        bgcGradient.Colors(0) = chartStyle.backgroundTopGradientColor.ToColor
        bgcGradient.Colors(1) = chartStyle.backgroundBottomGradientColor.ToColor
        bgcGradient.Position(0) = 0.0F
        bgcGradient.Position(1) = 0.2F
        bgcGradient.Position(2) = 1.0F

        Background = bgcGradient
        PlotAreaColor = chartStyle.plotAreaColor.ToColor

        ' Axis settings
        AxisX.Font = chartStyle.axisFont.ToFont
        AxisX.TextColor = chartStyle.axisFont.foreColor.ToColor

        AxisY.Font = chartStyle.axisFont.ToFont
        AxisY.TextColor = chartStyle.axisFont.foreColor.ToColor

        Dim gridColor = chartStyle.gridLineColor.toColor
        AxisX.Grids.Major.Color = gridColor
        AxisX.Grids.Minor.Color = gridColor
        AxisY.Grids.Major.Color = gridColor
        AxisY.Grids.Minor.Color = gridColor

        ' Sets ExtraLabel again by OR-ing it in, so the flag stays on whatever Style held before.
        AxisX.Style = AxisX.Style Or AxisStyles.ExtraLabel

        chartStyle = Nothing


        Dim fxChartStyle = ProTrader.Main.Main.workspace.styles.fxChart
        Border = New ChartFX.WinForms.Adornments.SimpleBorder(ChartFX.WinForms.Adornments.SimpleBorderType.None, fxChartStyle.borderColor.ToColor)

        LegendBox.Font = fxChartStyle.legendFont.ToFont
        LegendBox.TextColor = fxChartStyle.legendFont.foreColor.ToColor
        ' The legend stays hidden even though its font and color are set.
        LegendBox.Visible = False

        fxChartStyle = Nothing

        Dim chartAnalytical As ChartFX.WinForms.Financial.Analytical = mChartFXFinancial.Gallery.Analytical

        ApplyChartDisplayStyle(chartAnalytical.PriceDisplay)

        For Each study As Study In chartAnalytical.Studies
            ApplyStudyStyle(study)
        Next

        chartAnalytical = Nothing

        ' Only drawings created through AddDrawing are in this dictionary, so drawings added to
        ' the chart any other way are not restyled.
        For Each kvDrawingsByType In mDrawingFeaturesByType
            For Each drawing As DrawingFeature In kvDrawingsByType.Value
                ApplyDrawingFeatureStyle(kvDrawingsByType.Key, drawing)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Walks non-public fields by name ("br", then "h", then "a") and puts a PTStylableToolTip into
    ''' the last one. Each step is null-checked, so the method silently does nothing if any field is
    ''' missing. The last field is looked up on the declared type of "h", not on the type of its
    ''' value.
    ''' </summary>
    Public Sub SetChartToolTip()
        Dim o = Me.GetNonPublicFieldByName(Of Object)("br")
        Dim ff0 As Reflection.FieldInfo
        If o IsNot Nothing Then
            ff0 = o.GetType().GetField("h", Reflection.BindingFlags.[Instance] Or Reflection.BindingFlags.NonPublic)
            If ff0 IsNot Nothing Then
                Dim o2 = ff0.GetValue(o)
                If o2 IsNot Nothing Then
                    Dim ff = ff0.FieldType.GetField("a", Reflection.BindingFlags.[Instance] Or Reflection.BindingFlags.NonPublic)
                    If ff IsNot Nothing Then
                        ff.SetValue(o2, New PTStylableToolTip())
                    End If
                End If
            End If
        End If
    End Sub


#Region "Chart Display methods"
    ''' <summary>
    ''' Switches the price display first, then colors the series that the new display uses.
    ''' </summary>
    Public Sub SetChartDisplayType(ByVal displayType As ChartFX.WinForms.Financial.PriceDisplay)
        mChartFXFinancial.Gallery.Analytical.PriceDisplay = displayType

        ApplyChartDisplayStyle(displayType)
    End Sub

    ''' <summary>
    ''' Line colors only the close series, and HighLowClose only the low series. OpenHighLowClose
    ''' and Candlestick use the wick color for high and low, the up color for open and the down
    ''' color for close. Any other display makes all four series transparent.
    ''' </summary>
    Private Sub ApplyChartDisplayStyle(ByVal displayType As ChartFX.WinForms.Financial.PriceDisplay)
        Dim fxChartStyle = ProTrader.Main.Main.workspace.styles.fxChart

        Dim chartAnalytical As ChartFX.WinForms.Financial.Analytical = mChartFXFinancial.Gallery.Analytical

        Select Case displayType
            Case ChartFX.WinForms.Financial.PriceDisplay.Line
                chartAnalytical.ClosePriceSeries.Color = fxChartStyle.lineChartColor.ToColor
            Case ChartFX.WinForms.Financial.PriceDisplay.HighLowClose
                chartAnalytical.LowPriceSeries.Color = fxChartStyle.hlcChartColor.ToColor
            Case ChartFX.WinForms.Financial.PriceDisplay.OpenHighLowClose, ChartFX.WinForms.Financial.PriceDisplay.Candlestick
                chartAnalytical.HighPriceSeries.Color = fxChartStyle.ohlcChartWickColor.ToColor
                chartAnalytical.LowPriceSeries.Color = fxChartStyle.ohlcChartWickColor.ToColor
                chartAnalytical.OpenPriceSeries.Color = fxChartStyle.ohlcChartPriceUpColor.ToColor
                chartAnalytical.ClosePriceSeries.Color = fxChartStyle.ohlcChartPriceDownColor.ToColor
            Case Else
                chartAnalytical.OpenPriceSeries.Color = Color.Transparent
                chartAnalytical.HighPriceSeries.Color = Color.Transparent
                chartAnalytical.LowPriceSeries.Color = Color.Transparent
                chartAnalytical.ClosePriceSeries.Color = Color.Transparent
        End Select
        chartAnalytical = Nothing

    End Sub
#End Region

#Region "Chart Indicator methods"
    Public Function FindStudy(ByVal studyType As AnalyticalStudy) As Study
        Return mChartFXFinancial.Gallery.Analytical.Studies.FindStudy(studyType)
    End Function

    ''' <summary>
    ''' Styles the new study at once, since UpdateStyle only restyles studies present when it runs.
    ''' </summary>
    Public Function AddStudy(ByVal studyType As AnalyticalStudy) As Study
        Dim newStudy = mChartFXFinancial.Gallery.Analytical.Studies.Add(studyType)

        ApplyStudyStyle(newStudy)

        Return newStudy
    End Function

    Public Sub RemoveStudy(ByVal study As Study)
        mChartFXFinancial.Gallery.Analytical.Studies.Remove(study)
    End Sub

    ''' <summary>
    ''' Shared because it uses only the study and the workspace styles. Only series 0 is recolored,
    ''' and only when a color is configured for the study type; otherwise the current color is kept.
    ''' </summary>
    Public Shared Sub ApplyStudyStyle(ByVal study As Study)
        Dim chartStyle = ProTrader.Main.Main.workspace.styles.chart

        study.AxisY.Font = chartStyle.axisFont.ToFont
        study.AxisY.TextColor = chartStyle.axisFont.foreColor.ToColor

        chartStyle = Nothing

        Dim fxChartStyle = ProTrader.Main.Main.workspace.styles.fxChart

        If study.Series IsNot Nothing Then
            ' Recovers the study's type from the study object itself, because the caller passes
            ' only the Study.
            Dim analytical As AnalyticalStudy = ChartFX.WinForms.Financial.Internal.StudiesList.LoadStudyType(study).StudyType
            Dim portfolioStyle = fxChartStyle.FindStudyColor(analytical)

            If portfolioStyle IsNot Nothing Then
                study.Series(0).Color = portfolioStyle.ToColor
            End If
        End If
        fxChartStyle = Nothing
    End Sub

#End Region

#Region "Chart Drawing methods"
    ''' <summary>
    ''' Records the drawing under its type before styling it, so later UpdateStyle calls recolor it
    ''' too.
    ''' </summary>
    Public Function AddDrawing(ByVal drawingType As AnalyticalDrawing) As DrawingFeature
        Dim newDrawing = mChartFXFinancial.Gallery.Analytical.Drawings.Add(drawingType)
        AddToCollection(Of AnalyticalDrawing, DrawingFeature)(mDrawingFeaturesByType, drawingType, newDrawing)

        ApplyDrawingFeatureStyle(drawingType, newDrawing)
        Return newDrawing
    End Function

    ''' <summary>
    ''' Changes only the line color, and only when the style defines one for this drawing type.
    ''' </summary>
    Private Shared Sub ApplyDrawingFeatureStyle(drawingType As AnalyticalDrawing, objDrawing As DrawingFeature)
        Dim fxChartStyle = ProTrader.Main.Main.workspace.styles.fxChart
        Dim portfolioStyle = fxChartStyle.FindDrawingFeatureColor(drawingType)

        If portfolioStyle IsNot Nothing Then
            objDrawing.Line.Color = portfolioStyle.ToColor
        End If
    End Sub

    ''' <summary>
    ''' Clears the chart's drawings and the type dictionary together, so UpdateStyle never touches
    ''' drawings already removed from the chart.
    ''' </summary>
    Public Sub ClearDrawings()
        mChartFXFinancial.Gallery.Analytical.Drawings.Clear()
        mDrawingFeaturesByType.Clear()
    End Sub


#End Region

End Class
End Namespace
