Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports System.ComponentModel
Imports System.Reflection

Namespace Controls
''' <summary>
''' Grid control whose default view is the PT banded view; it can fit column widths and its own
''' height to the content and show a single tooltip.
''' </summary>
Public Class PTGridDE

	Private m_ptViewInfo As DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridViewInfo
	Private m_tooltip As PTStylableToolTip
	''' <summary>
	''' When False, resizing leaves column widths and height as they are.
	''' </summary>
	Public AutomaticalShowHorizontalScrollbar As Boolean = True

#Region "Constructors"

	''' <summary>
	''' Initializes a new instance of the <see cref="PTGridDE"/> class.
	''' </summary>
	''' <param name="container">The container.</param>
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New(ByVal container As IContainer)
		MyClass.New()

		If Not container Is Nothing Then
			container.Add(Me)
		End If
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="PTGridDE"/> class.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New()
		MyBase.New()

		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Creates the default view.
	''' </summary>
	''' <returns>The created view</returns>
	Protected Overrides Function CreateDefaultView() As DevExpress.XtraGrid.Views.Base.BaseView
		' The name must match a view registered in RegisterAvailableViewsCore, or no view of this
		' type is created.
		Return Me.CreateView("PTGridDEView")
	End Function

	''' <summary>
	''' Registers a set of views that are available for use with this grid.
	''' </summary>
	''' <param name="collection">A System.ComponentModel.InfoCollection that provides access to the GridControl.ViewInfoRegistrator object.</param>
	''' <remarks>
	''' Override this method to register custom view using the GridControl.ViewInfoRegistrator.Register method.
	''' 
	''' Implementing the base PreRegisterAvailableViews and base method is not required since your view 
	''' should not inherit from other view (default Views(Grid,Bend) views logic is not applied in PTGrid).
	''' 
	''' </remarks>
	Protected Overrides Sub RegisterAvailableViewsCore(ByVal collection As DevExpress.XtraGrid.Registrator.InfoCollection)
		' The base registrations are kept, so the standard views stay available next to the PT
		' banded view.
		MyBase.RegisterAvailableViewsCore(collection)
		collection.Add(New PTGridDEBandedGridInfoRegistrator())
	End Sub

	''' <summary>
	''' Gets the grid view
	''' </summary>
	Private ReadOnly Property PTGridView() As PTGridDEView
		Get
			' This assumes the main view is a PTGridDEView, which CreateDefaultView supplies.
			Return Me.MainView
		End Get
	End Property

	Public Property AllowColumnAutoSize As Boolean = False

	''' <summary>
	''' Defines auto width for columns basing on current width of grid control
	''' </summary>
	Public Sub SetColumnAutoWidthBasedOnGridWidth()
		Me.setViewInfo()
		If Not Me.m_ptViewInfo Is Nothing Then
			Dim nYOffset As Integer = SystemInformation.HorizontalScrollBarHeight
			' Adds the average row height, so the minimum fits one row. Example: 200 px over 10
			' rows adds 20. Math.Max avoids dividing by zero when there are no rows.
			nYOffset += Me.m_ptViewInfo.ViewRects.RowsTotalHeight / Math.Max(1, Me.m_ptViewInfo.RowsInfo.Count)
			nYOffset += Me.m_ptViewInfo.BandRowHeight
			nYOffset += 2

			' The columns are wider than the control, so auto width is turned off to get a
			' horizontal scrollbar. The height is raised to fit the bands, one row and the
			' scrollbar.
			If Me.m_ptViewInfo.ViewRects.ColumnTotalWidth > Me.Width Then
				Me.PTGridView.OptionsView.ColumnAutoWidth = False
				' A grid docked to fill keeps its parent's height: raising it would only lay the
				' parent out again, which docks it back and resizes it, without end.
				If Me.Height < nYOffset AndAlso Me.Dock <> DockStyle.Fill Then
					Me.Height = nYOffset
				End If
			Else
				' Auto width is on only when AllowColumnAutoSize is False.
				Me.PTGridView.OptionsView.ColumnAutoWidth = Not Me.AllowColumnAutoSize
				' Only a height equal to the minimum set above is refitted to the content. Any
				' other height is left alone.
				If Me.Height = nYOffset Then Me.BestFitHeight()
			End If
		End If
	End Sub

	''' <summary>
	''' On grid width changed redefine column sizes
	''' </summary>
	Private Sub PTGridDE_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		' Resize can fire before a main view exists.
		If Not Me.PTGridView Is Nothing AndAlso Me.AutomaticalShowHorizontalScrollbar Then
			Me.SetColumnAutoWidthBasedOnGridWidth()
		End If
	End Sub

	''' <summary>
	''' Gets main view viewinfo,
	''' </summary>
	Private Sub setViewInfo()
		If Me.m_ptViewInfo Is Nothing Then
			' Reads a non-public field by name. If that field is absent, fi is Nothing and
			' GetValue throws. The result is cached after the first read.
			Dim fi As FieldInfo = Me.PTGridView.GetType().GetField("fViewInfo", BindingFlags.NonPublic Or BindingFlags.Instance)
			Me.m_ptViewInfo = CType(fi.GetValue(Me.ViewCollection(0)), DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridViewInfo)
		End If
	End Sub

	''' <summary>
	''' Gets visible rows count of grid (with not shown scope)
	''' </summary>
	''' <returns>count of visible rows</returns>
	Public Function VisibleRowsCount() As Integer
		Me.setViewInfo()
		If Not Me.m_ptViewInfo Is Nothing Then
			Return Me.m_ptViewInfo.RowsInfo.Count
		Else
			Return 0
		End If
	End Function

	Public Sub BestFitHeight()
		Me.setViewInfo()
		If Not Me.m_ptViewInfo Is Nothing Then

			' Example: parent client height 300, top 20, content 150 gives 150. Content 400 is capped at
			' 280.
			Dim nHeight As Integer = Me.m_ptViewInfo.CalcRealViewHeight(New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height))
			Dim nAvailable As Integer = If(Me.Parent IsNot Nothing, Me.Parent.ClientSize.Height, Me.ClientSize.Height)
			nHeight = Math.Min(nAvailable - Me.Location.Y, nHeight)

			Me.Size = New Size(Me.Width, nHeight)
            ' Lets the view recompute its layout for the new size.
            Me.PTGridView.LayoutChanged()
		End If
	End Sub

	''' <summary>
	''' Sets the tooltip that appears when the mouse is over the grid.
	''' Clears the tooltip if <paramref name="tooltipText"/> is a null reference or an empty string.
	''' </summary>
	''' <param name="toolTipText">The tooltip text or a null reference or an empty string to clear the tooltip.</param>
	Public Sub SetToolTip(toolTipText As String)
		If Not String.IsNullOrEmpty(toolTipText) Then
			If m_tooltip Is Nothing Then
				m_tooltip = New PTStylableToolTip()
				' 86,400,000 ms, so the tooltip stays up while the pointer rests on the grid.
				m_tooltip.AutoPopDelay = CInt(TimeSpan.FromDays(1).TotalMilliseconds)
			End If

			m_tooltip.SetToolTip(Me, toolTipText)
		ElseIf m_tooltip IsNot Nothing Then
			' The tooltip instance is kept and reused when text is set again.
			m_tooltip.SetToolTip(Me, "")
		End If
	End Sub

	''' <summary>
	''' On visibility changed invoke
	''' </summary>
	Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
		' Calls from other threads are marshalled to the UI thread. Invoke blocks until the change
		' is applied.
		If Me.InvokeRequired Then
			Me.Invoke(New dlgVisibleCore(AddressOf Me.SetVisibleCore), New Object() {value})
		Else
			MyBase.SetVisibleCore(value)
		End If
	End Sub

	Private Delegate Sub dlgVisibleCore(ByVal value As Boolean)
End Class
End Namespace
