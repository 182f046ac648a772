Imports FxBPrices
Imports FxBPricesInterfaces
Imports Models

Namespace Forms

    ''' <summary>
    ''' The chart of a symbol (PTChartFX): one bar each PriceBarDurationID of the symbol's bid, the
    ''' last bars from the pricing server's historic prices (each bar the prices at its start and
    ''' end), the current bar following the prices; ticks start from the price now, one point a
    ''' price. The chart quote disclaimer must be agreed to first, once a session; its menu's
    ''' "Select bars" sets how many bars it shows, and the menu sets the display type, adds and
    ''' removes studies, adds drawings and clears them.
    ''' </summary>
    Public Class PTFormChartFX
        Inherits PTFormPrices

        Private Shared mDisclaimerAgreed As Boolean

        Public Property Symbol As String
        Public Property PriceBarDurationID As PriceBarDurationCommandIDs
        ''' <summary>How many bars the chart shows.</summary>
        Public Property Bars As Integer = 60

        Friend ReadOnly Chart As New Controls.PTChartFX With {.Dock = DockStyle.Fill}
        Private ReadOnly mMenu As New Controls.PTContextMenuStrip

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)
            Category = workspace.FxbCategory.Chart
            Controls.Add(Chart)
            If DesignMode Then Return
            mMenu.Items.Add(mStrings.GetValue("title.select.bars"), Nothing, AddressOf SelectBars_Click)
            AddSubmenu(Of ChartFX.WinForms.Financial.PriceDisplay)("menu.chart.display", AddressOf Chart.SetChartDisplayType, Function(type) type = Chart.ChartFXFinancial.Gallery.Analytical.PriceDisplay)
            AddSubmenu(Of ChartFX.WinForms.Financial.AnalyticalStudy)("menu.chart.study", AddressOf ToggleStudy, Function(type) Chart.FindStudy(type) IsNot Nothing)
            Dim drawings As ToolStripMenuItem = AddSubmenu(Of ChartFX.WinForms.Financial.AnalyticalDrawing)("menu.chart.drawing", Sub(type) Chart.AddDrawing(type), Function(type) False)
            drawings.DropDownItems.Add(New ToolStripSeparator)
            drawings.DropDownItems.Add(mStrings.GetValue("menu.chart.clear.drawings"), Nothing, Sub() Chart.ClearDrawings())
            Chart.ContextMenuStrip = mMenu
        End Sub

        ''' <summary>
        ''' A submenu of the chart's menu: an item each value of the enum that the strings table names
        ''' (the key, a dot and the value's name in lower case; the volume studies have none, since the
        ''' bars have no volume), clicked with its value, checked where isChecked holds.
        ''' </summary>
        Private Function AddSubmenu(Of T)(ByVal key As String, ByVal click As Action(Of T), ByVal isChecked As Func(Of T, Boolean)) As ToolStripMenuItem
            Dim menu As New ToolStripMenuItem(mStrings.GetValue(key))
            For Each value As T In [Enum].GetValues(GetType(T))
                Dim text As String = mStrings.GetValue(key & "." & value.ToString().ToLowerInvariant(), False)
                Dim picked As T = value
                If text <> "" Then menu.DropDownItems.Add(New ToolStripMenuItem(text, Nothing, Sub() click(picked)) With {.Tag = value})
            Next
            AddHandler menu.DropDownOpening, Sub()
                                                 For Each item As ToolStripMenuItem In menu.DropDownItems.OfType(Of ToolStripMenuItem)().Where(Function(i) i.Tag IsNot Nothing)
                                                     item.Checked = isChecked(CType(item.Tag, T))
                                                 Next
                                             End Sub
            mMenu.Items.Add(menu)
            Return menu
        End Function

        ''' <summary>Adds the study, or removes it where the chart shows it.</summary>
        Private Sub ToggleStudy(ByVal type As ChartFX.WinForms.Financial.AnalyticalStudy)
            Dim study As ChartFX.WinForms.Financial.Study = Chart.FindStudy(type)
            If study Is Nothing Then Chart.AddStudy(type) Else Chart.RemoveStudy(study)
        End Sub

        Protected Overrides ReadOnly Property DefaultTitle As String
            Get
                Return mStrings.GetValue("menu.charts")
            End Get
        End Property

        Public Overrides ReadOnly Property Title As String
            Get
                Return DefaultTitle & " - " & Models.Application.ApplicationModel.SymbolLongName(Symbol) & " " & PriceBarDurationID.ToString()
            End Get
        End Property

        ''' <summary>Once the form has loaded (and the workspace opened all its windows), the disclaimer and the bars.</summary>
        Protected Overrides Sub OnLoadCore()
            BeginInvoke(New MethodInvoker(AddressOf Start))
        End Sub

        ''' <summary>The disclaimer (once a session; the chart closes when it is refused), then the bars.</summary>
        Private Sub Start()
            If Not mDisclaimerAgreed Then
                Using disclaimer As New PTFormChartQuoteDisclaimer(False, False)
                    mDisclaimerAgreed = disclaimer.ShowDialog(Me) = DialogResult.Yes
                End Using
                If Not mDisclaimerAgreed Then
                    CloseChart()
                    Return
                End If
            End If
            LoadBars()
        End Sub

        Private Sub CloseChart()
            Dim settings As FormSettings = TryCast(Tag, FormSettings)
            If settings IsNot Nothing AndAlso settings.AssociatedDockWindow IsNot Nothing Then settings.AssociatedDockWindow.Close() Else Close()
        End Sub

        Public Overrides Sub UpdateStyle()
            MyBase.UpdateStyle()
            Chart.UpdateStyle()
        End Sub

        ''' <summary>The length of a bar; Nothing for ticks.</summary>
        Private ReadOnly Property Duration As TimeSpan?
            Get
                Select Case PriceBarDurationID
                    Case PriceBarDurationCommandIDs.Ticks : Return Nothing
                    Case PriceBarDurationCommandIDs.OneMinute : Return TimeSpan.FromMinutes(1)
                    Case PriceBarDurationCommandIDs.TwoMinutes : Return TimeSpan.FromMinutes(2)
                    Case PriceBarDurationCommandIDs.FiveMinutes : Return TimeSpan.FromMinutes(5)
                    Case PriceBarDurationCommandIDs.FifteenMinutes : Return TimeSpan.FromMinutes(15)
                    Case PriceBarDurationCommandIDs.ThirtyMinutes : Return TimeSpan.FromMinutes(30)
                    Case PriceBarDurationCommandIDs.SixtyMinutes : Return TimeSpan.FromHours(1)
                    Case PriceBarDurationCommandIDs.Monthly : Return TimeSpan.FromDays(30)
                    Case Else : Return TimeSpan.FromDays(1)
                End Select
            End Get
        End Property

        ''' <summary>The bars before now: each from the historic prices at its start and at its end.</summary>
        Private Sub LoadBars()
            Chart.ResetData()
            Dim now As Date = Main.Main.ptApplication.GetServerTime()
            If Duration.HasValue Then
                Dim length As TimeSpan = Duration.Value
                Dim start As Date = now - TimeSpan.FromTicks(length.Ticks * (Bars - 1))
                Dim opening As IPrices = Main.Main.ptApplication.GetHistoricPrice(Symbol, start - length)?.Prices
                For i As Integer = 0 To Bars - 1
                    Dim closing As IPrices = Main.Main.ptApplication.GetHistoricPrice(Symbol, start + TimeSpan.FromTicks(length.Ticks * i))?.Prices
                    If closing IsNot Nothing AndAlso closing.TradeDate <> Date.MinValue Then
                        Dim first As Double = If(opening Is Nothing OrElse opening.TradeDate = Date.MinValue, closing.PriceData(PriceValueTypes.Bid), opening.PriceData(PriceValueTypes.Bid))
                        Chart.AddData(Bar(start + TimeSpan.FromTicks(length.Ticks * (i - 1)), first, closing.PriceData(PriceValueTypes.Bid)))
                    End If
                    opening = closing
                Next
            Else
                Dim bid As Double = Main.Main.ptApplication.GetCurrentPrice(Symbol).Prices.PriceData(PriceValueTypes.Bid)
                Chart.AddData(Bar(now, bid, bid))
            End If
        End Sub

        ''' <summary>A bar as company prices: open and close, the high and low of the two.</summary>
        Private Shared Function Bar(ByVal start As Date, ByVal open As Double, ByVal close As Double) As ICompanyPrices
            Dim record As New PriceRecord With {.TradeDate = start}
            record.Values(PriceValueTypes.ePriceOpen) = open
            record.Values(PriceValueTypes.ePriceClose) = close
            record.Values(PriceValueTypes.ePriceHigh) = Math.Max(open, close)
            record.Values(PriceValueTypes.ePriceLow) = Math.Min(open, close)
            Return New CCompanyPrices(Nothing, False) With {.Prices = New CPrices(record)}
        End Function

        Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
            Return Symbol.Symbol = Me.Symbol
        End Function

        Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
            BeginInvoke(New Action(Of Double, Date)(AddressOf AddPrice), companyPrice.Prices.PriceData(PriceValueTypes.Bid), companyPrice.Prices.TradeDate)
        End Sub

        ''' <summary>
        ''' A new price: the current bar's close (its high or low when beyond them), else the first
        ''' of a new bar (of a new point for ticks), which drops the first once the chart is full.
        ''' </summary>
        Private Sub AddPrice(ByVal bid As Double, ByVal time As Date)
            If Not mDisclaimerAgreed OrElse IsDisposed Then Return
            If Not Chart.HasData() Then
                Chart.AddData(Bar(time, bid, bid))
                Return
            End If
            Dim updates As DataTable = Chart.UpdatesDT
            Dim last As DataRow = updates.Rows(updates.Rows.Count - 1)
            Dim start As Date = time
            If Duration.HasValue Then
                Dim length As Long = Duration.Value.Ticks
                start = CDate(last("Date")).AddTicks(length * ((time - CDate(last("Date"))).Ticks \ length))
            End If
            If Duration.HasValue AndAlso start = CDate(last("Date")) Then
                last("High") = Math.Max(CDbl(last("High")), bid)
                last("Low") = Math.Min(CDbl(last("Low")), bid)
                last("Close") = bid
                Chart.SyncUpdateswithChartData()
            ElseIf updates.Rows.Count < Math.Max(Bars, 2) Then
                Chart.SyncUpdateswithChartData()
                Chart.AddData(Bar(start, bid, bid))
            Else
                updates.Rows.RemoveAt(0)
                updates.Rows.Add(start, bid, bid, bid, bid, Date.MinValue)
                Chart.SyncUpdateswithChartData()
            End If
        End Sub

        Private Sub SelectBars_Click(ByVal sender As Object, ByVal e As EventArgs)
            Using dialog As New PTPriceBarEditDialog With {.Bars = Bars}
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                Bars = dialog.Bars
            End Using
            LoadBars()
            NotifyWorkspaceChanged()
        End Sub

    End Class

End Namespace
