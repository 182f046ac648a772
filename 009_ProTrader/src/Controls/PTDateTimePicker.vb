' Restyles a Telerik date picker and its drop-down calendar from the workspace style settings, and
' rebuilds the calendar footer so the today button sits centered. The constructor finds the
' border, arrow button, popup and calendar parts in the element tree and keeps them in fields,
' which ApplyStyle and the render and mouse handlers later share. RenderDayCell recolors day cells
' on each render and on mouse move, so hover and selection colors hold through the control's own
' repaints. A language change retitles the today button and sets a flag that makes the next
' calendar paint recompute the footer placeholder width.
Imports Telerik.WinControls
Imports Telerik.WinControls.Layouts
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI

Namespace Controls
Public Class PTDateTimePicker

	Private WithEvents m_calendar As RadCalendar
	Private WithEvents m_todayButton As RadButtonElement
	Private WithEvents m_arrowButton As RadDateTimePickerArrowButtonElement
	Private ReadOnly m_dateTimePickerBorderElement As BorderPrimitive
	Private ReadOnly m_leftPlaceholderLabel As New RadLabelElement() With {.AutoSize = False}
	''' <summary>
	''' Set when the footer layout may have changed. The next calendar paint recenters the today
	''' button and clears the flag. It starts true so the first paint centers the button.
	''' </summary>
	Private m_repositionTodayButton As Boolean = True
	Private ReadOnly m_popupControl As RadDateTimePickerDropDown
	Private ReadOnly m_calendarElement As RadCalendarElement
	Private ReadOnly m_navigationElement As CalendarNavigationElement
	Private ReadOnly m_statusElement As CalendarStatusElement
	Private ReadOnly m_contentElement As CalendarTableElement

	Public Property CalendarDayNameFormat As DayNameFormat = DayNameFormat.Short

	Public Property CalendarTitleFormat As String = "MMMM yyyy"

	Public Property AllowFutureDates As Boolean = True

	Public Sub New()
		InitializeComponent()

		' Parts are located by type and class name. The arrow button sits inside the first dock
		' panel of the picker element.
		m_dateTimePickerBorderElement = ControlExtensions.GetChildByTypeAndClass(Of BorderPrimitive)(Me.DateTimePickerElement, "DateTimePickerBorder")
		Dim dockPanel As DockLayoutPanel = ControlExtensions.GetFirstChildByType(Of DockLayoutPanel)(Me.DateTimePickerElement)
		m_arrowButton = ControlExtensions.GetChildByTypeAndClass(Of RadDateTimePickerArrowButtonElement)(dockPanel, "ArrowButton")

		' The popup, the calendar and all its sub-elements are reached through the picker's
		' current calendar behavior.
		Dim calendarBehavior As RadDateTimePickerCalendar = TryCast(Me.DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar)
		m_popupControl = calendarBehavior.PopupControl
		m_calendar = calendarBehavior.Calendar
		m_calendarElement = m_calendar.CalendarElement
		m_todayButton = m_calendar.TodayButton
		m_navigationElement = m_calendarElement.CalendarNavigationElement
		m_statusElement = m_calendarElement.CalendarStatusElement
		m_contentElement = TryCast(m_calendarElement.CalendarVisualElement, MonthViewElement).TableElement

		' The footer stays shown, but its default children are cleared. The status element then
		' holds only the new panel, which contains the placeholder label followed by the today
		' button.
		m_calendar.ShowFooter = True
		m_statusElement.Margin = System.Windows.Forms.Padding.Empty
		m_statusElement.Children.Clear()
		m_todayButton.StretchHorizontally = False

		' In this horizontal stack, the fixed-size label on the left pushes the non-stretching
		' today button to the right. ResizePlaceholderLabel sizes the label so the button ends up
		' centered.
		Dim footerPanel As New StackLayoutPanel() With {.StretchHorizontally = True, .StretchVertically = False}
		footerPanel.Children.Add(m_leftPlaceholderLabel)
		footerPanel.Children.Add(m_todayButton)
		m_statusElement.Children.Add(footerPanel)

		If ProTrader.Main.Main.workspace IsNot Nothing Then
			AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
		End If

		ApplyStyle()
	End Sub

	''' <summary>
	''' Applies the workspace styles to the date picker and its calendar
	''' </summary>
	Public Sub ApplyStyle()
		With ProTrader.Main.Main.workspace.styles.window
			Me.DateTimePickerElement.Font = .textBoxFont.ToFont()
			Me.DateTimePickerElement.ForeColor = .textBoxFont.foreColor.ToColor()
			Me.DateTimePickerElement.TextBoxElement.BackColor = .textBoxBackColor.ToColor()
		End With

		With ProTrader.Main.Main.workspace.styles.datePicker
			m_dateTimePickerBorderElement.ForeColor = .datePickerUnselectedBorderColor.ToColor()
			m_arrowButton.Border.ForeColor = .datePickerUnselectedBorderColor.ToColor()
			m_arrowButton.Fill.GradientStyle = GradientStyles.Solid
			m_arrowButton.Fill.BackColor = .datePickerArrowButtonBackColor.ToColor()

			' Only the cells that exist now are recolored here. RenderDayCell colors cells again
			' each time they render.
			For Each cell As CalendarCellElement In m_contentElement.Children
				cell.ForeColor = .dayCellForeColor.ToColor()
				cell.GradientStyle = GradientStyles.Solid
			Next

			m_contentElement.BackColor = .contentBackColor.ToColor()
			m_calendarElement.BackColor = .contentBackColor.ToColor()
			m_popupControl.BackColor = .contentBackColor.ToColor()

			m_navigationElement.ForeColor = .headerForeColor.ToColor()
			m_navigationElement.BackColor = .headerBackColor.ToColor()
			m_navigationElement.BorderGradientStyle = GradientStyles.Solid
			' Four separate borders are used so that only a one-pixel bottom line, in the border
			' color, divides the header from the day table.
			m_navigationElement.BorderBoxStyle = BorderBoxStyle.FourBorders
			m_navigationElement.BorderBottomColor = .borderColor.ToColor()
			m_navigationElement.BorderLeftWidth = 0
			m_navigationElement.BorderRightWidth = 0
			m_navigationElement.BorderTopWidth = 0
			m_navigationElement.BorderBottomWidth = 1

			m_statusElement.ForeColor = .footerForeColor.ToColor()
			m_statusElement.BackColor = .footerBackColor.ToColor()

			m_todayButton.ButtonFillElement.GradientStyle = GradientStyles.Solid
			m_todayButton.ButtonFillElement.BackColor = .todayButtonBackColor.ToColor()
			m_todayButton.BorderElement.ForeColor = .todayButtonUnselectedBorderColor.ToColor()
			m_todayButton.ForeColor = .todayButtonForeColor.ToColor()
		End With
	End Sub

	''' <summary>
	''' The formats are pushed to the calendar on every open, so changes made after construction
	''' apply the next time the popup opens. The popup then sizes itself to its content.
	''' </summary>
	Protected Overrides Sub OnOpened(ByVal e As EventArgs)
		m_calendar.TitleFormat = Me.CalendarTitleFormat
		m_calendar.DayNameFormat = Me.CalendarDayNameFormat
		m_popupControl.SizingMode = SizingMode.None
		m_popupControl.AutoSize = True
		MyBase.OnOpened(e)
	End Sub

	''' <summary>
	''' Recentering waits for a paint because element sizes are settled only after layout. The flag
	''' limits it to one run per change.
	''' </summary>
	Private Sub OnCalendarPaint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles m_calendar.Paint
		If m_repositionTodayButton Then
			ResizePlaceholderLabel()
			m_repositionTodayButton = False
		End If
	End Sub

	''' <summary>
	''' When future dates are disallowed, days after MaxDate are hidden and skip styling. Earlier
	''' days are set visible explicitly, which undoes any hiding applied to the same element before.
	''' </summary>
	Private Sub OnCalendarElementRender(ByVal sender As Object, ByVal e As RenderElementEventArgs) Handles m_calendar.ElementRender
		If Not Me.AllowFutureDates Then
			If Date.Compare(e.Day.Date, Me.MaxDate.Date) > 0 Then
				e.Element.Visibility = ElementVisibility.Hidden
				Return
			Else
				e.Element.Visibility = ElementVisibility.Visible
			End If
		End If

		' Selection is recomputed from the picker's Value by date only, so the time of day is
		' ignored. The colors then follow.
		Dim cell As CalendarCellElement = TryCast(e.Element, CalendarCellElement)
		If cell IsNot Nothing Then
			cell.Selected = (Date.Compare(cell.Date, Me.Value.Date) = 0)
			RenderDayCell(cell)
		End If
	End Sub

	''' <summary>
	''' Cells in row 0 are left alone. The cell under the pointer gets the hover color, and every
	''' other cell gets its today and selected colors back.
	''' </summary>
	Private Sub OnCalendarMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_calendar.MouseMove
		For Each cell As CalendarCellElement In m_contentElement.Children
			If cell.Row <> 0 Then
				If cell.HitTest(e.Location) Then
					cell.BackColor = ProTrader.Main.Main.workspace.styles.datePicker.dayCellHoverBackColor.ToColor()
				Else
					RenderDayCell(cell)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Today's cell gets a distinct border, and other cells get a border in the background color so
	''' it blends in. Selected cells get the selected fill, and the rest get the background fill.
	''' </summary>
	Private Shared Sub RenderDayCell(ByVal dayElement As CalendarCellElement)
		With ProTrader.Main.Main.workspace.styles.datePicker
			If dayElement.Today Then
				dayElement.BorderColor = .todayCellBorderColor.ToColor()
			Else
				dayElement.BorderColor = .contentBackColor.ToColor()
			End If

			If dayElement.Selected Then
				dayElement.BackColor = .dayCellSelectedBackColor.ToColor()
			Else
				dayElement.BackColor = .contentBackColor.ToColor()
			End If
		End With
	End Sub

	Private Sub OnTodayButtonMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_todayButton.MouseEnter
		m_todayButton.BorderElement.ForeColor = ProTrader.Main.Main.workspace.styles.datePicker.todayButtonSelectedBorderColor.ToColor()
	End Sub

	Private Sub OnTodayButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_todayButton.MouseLeave
		m_todayButton.BorderElement.ForeColor = ProTrader.Main.Main.workspace.styles.datePicker.todayButtonUnselectedBorderColor.ToColor()
	End Sub

	''' <summary>
	''' "Today" here means MaxDate, not the system clock.
	''' </summary>
	Private Sub OnTodayButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_todayButton.Click
		Me.Value = Me.MaxDate
	End Sub

	Private Sub OnArrowButtonMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_arrowButton.MouseEnter
		m_arrowButton.Border.ForeColor = ProTrader.Main.Main.workspace.styles.datePicker.datePickerSelectedBorderColor.ToColor()
	End Sub

	Private Sub OnArrowButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_arrowButton.MouseLeave
		m_arrowButton.Border.ForeColor = ProTrader.Main.Main.workspace.styles.datePicker.datePickerUnselectedBorderColor.ToColor()
	End Sub

	''' <summary>
	''' Runs on the workspace language update event. The button text width can change, so the flag
	''' asks the next paint to recenter the button.
	''' </summary>
	Private Sub UpdateLanguage()
		m_repositionTodayButton = True
		m_todayButton.Text = ProTrader.Main.Main.Strings.GetValue("today.titlecase")
		Me.DateTimePickerElement.Culture = ProTrader.Main.Main.ptApplication.CurrentPTPCulture
	End Sub

	''' <summary>
	''' Centers the today button in the footer by sizing the placeholder on its left
	''' </summary>
	Private Sub ResizePlaceholderLabel()
		' The label width is half the free footer width minus the button's left margin. Example: a
		' footer of 200, a button of 80 and a margin of 4 give (200-80)/2-4 = 56. The button body
		' then spans 60 to 140, centered on 100.
		Dim statusHeight As Integer = m_statusElement.Size.Height
		Dim statusWidth As Integer = m_statusElement.Size.Width
		Dim buttonWidth As Integer = m_todayButton.Size.Width
		Dim buttonMarginLeft As Integer = m_todayButton.Margin.Left
		m_leftPlaceholderLabel.Size = New Size(CInt((statusWidth - buttonWidth) / 2 - buttonMarginLeft), statusHeight)
	End Sub
End Class
End Namespace
