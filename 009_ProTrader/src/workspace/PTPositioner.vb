' Places forms in a RadDock workspace according to each form's category. DisplayForm first looks
' for a visible tab strip that already holds forms of the same category, and adds the form there
' as a tab. If there is no such strip, it uses the docking rule registered for the category, and
' if that gives no window it floats the form. The chosen dock window is recorded in the form's
' FormSettings tag, and the window is named from the form's type and the given guid. The second
' constructor can replace any per-category rule.
Imports PT.PTPresentation

Imports Telerik.WinControls.UI.Docking
Imports System.Windows.Forms
Imports ProTrader.Forms
Imports ProTrader.Controls
Imports BridgeTraderClient.PresentationInterfaces.MVP

Namespace workspace
Public Class PTPositioner
    Implements workspace.IPTPositioner

    Private radDock As RadDock
    ''' <summary>
    ''' Maps each category to a function that docks the form and returns its window. Unknown floats
    ''' the form, Tool docks it right and auto-hides it, and the other categories dock at a fixed
    ''' side.
    ''' </summary>
    Private dockingFunctions As IDictionary(Of FxbCategory, Func(Of Form, DockWindow))


    Public Sub New(ByVal dock As RadDock)
        radDock = dock
        dockingFunctions = New Dictionary(Of FxbCategory, Func(Of Form, DockWindow))()
        dockingFunctions.Add(FxbCategory.Unknown, Function(form As Form) Me.FloatWindow(form))
        dockingFunctions.Add(FxbCategory.Blotter, Function(form As Form) radDock.DockControl(form, DockPosition.Bottom))
        dockingFunctions.Add(FxbCategory.Chart, Function(form As Form) radDock.DockControl(form, DockPosition.Right))
        dockingFunctions.Add(FxbCategory.Quote, Function(form As Form) radDock.DockControl(form, DockPosition.Top))
        dockingFunctions.Add(FxbCategory.Tool, Function(form As Form) Me.DockAndAutoHide(form, DockPosition.Right))
        dockingFunctions.Add(FxbCategory.Trading, Function(form As Form) radDock.DockControl(form, DockPosition.Right))
    End Sub

    Public Sub New(ByVal dock As RadDock, ByVal [overrides] As IDictionary(Of FxbCategory, Func(Of Form, DockWindow)))
        Me.New(dock)
        ' An override replaces the rule the first constructor registered for its category.
        If [overrides] IsNot Nothing AndAlso [overrides].Count > 0 Then
            For Each key As FxbCategory In [overrides].Keys
                dockingFunctions(key) = [overrides](key)
            Next
        End If
    End Sub

    Public Sub DisplayForm(ByVal form As System.Windows.Forms.Form, ByVal guid As System.Guid) Implements workspace.IPTPositioner.DisplayForm
        Dim category As FxbCategory = Categorize(form)
        radDock.SuspendLayout()
        radDock.ActiveWindow = Nothing
        Dim dockWin As DockWindow = Nothing
        ' An existing strip with matching forms takes precedence over the category's own docking
        ' rule.
        Dim tabStrip As DockTabStrip = FindBestTabFor(category)
        If tabStrip IsNot Nothing Then
            tabStrip.SuspendLayout()
            ' Fill docks the form as another tab in the found strip.
            dockWin = radDock.DockControl(form, tabStrip, DockPosition.Fill)
            tabStrip.ResumeLayout()
            tabStrip.Invalidate()
            tabStrip.Update()
        Else
            ' The dictionary indexer throws if the category has no entry. An override mapped to
            ' Nothing falls through to floating the form below.
            Dim dockFunc As Func(Of Form, DockWindow) = dockingFunctions(category)
            If dockFunc IsNot Nothing Then
                dockWin = dockFunc(form)
            End If
        End If
        If dockWin Is Nothing Then
            dockWin = Me.FloatWindow(form)
        End If
        ' A FormSettings object already present keeps its mapper id. Only a newly created one
        ' receives this guid, but every form gets its AssociatedDockWindow updated.
        If form.Tag Is Nothing OrElse Not TypeOf form.Tag Is FormSettings Then
            form.Tag = New FormSettings()
            CType(form.Tag, FormSettings).DockWorkspaceWindowMapperId = guid
        End If
        CType(form.Tag, FormSettings).AssociatedDockWindow = dockWin
        ' Gives a name of the form "<full type name>;<guid>", which ties the window to both the
        ' form type and the mapper id.
        dockWin.Name = form.GetType().ToString() & ";" & guid.ToString()
        radDock.ActiveWindow = dockWin
        radDock.ResumeLayout()
        dockWin.SetCaption(form.Text)
        dockWin.Select()
    End Sub

    ''' <summary>
    ''' A FxbCategory stored in Tag takes precedence, so tagged forms with the same category group
    ''' together. Otherwise Category is read late-bound, and any exception, such as a missing
    ''' member, yields Unknown.
    ''' </summary>
    Protected Overridable Function Categorize(ByVal form) As Object
        'As per request for Order Ticket docking behaviour of several orderded tickets on the same instrument
        'which would (if in the same group) all open in the same group:
        If form.Tag IsNot Nothing AndAlso TypeOf form.Tag Is FxbCategory Then
            Return CType(form.Tag, FxbCategory)
        End If
        Dim cat As FxbCategory = FxbCategory.Unknown

        Try
            cat = form.Category
        Catch ex As Exception
        End Try
        Return cat
    End Function

    ''' <summary>
    ''' Shows the form inside a new ToolWindow, floated over the dock. The size is the larger of the
    ''' form's size and the tool window's preferred size, capped to the dock's bounds. For example,
    ''' a 300-wide form with a 200 preferred width inside an 800-wide dock gets a width of 300.
    ''' </summary>
    Private Function FloatWindow(ByVal form As Form) As Telerik.WinControls.UI.Docking.ToolWindow
        Dim toolWindow As Telerik.WinControls.UI.Docking.ToolWindow = New Telerik.WinControls.UI.Docking.ToolWindow()
        ProTrader.Main.Main.workspace.mainGroup.SetFormDockableProperties(form)
        form.Show()

        Dim prevSize As New Drawing.Size(form.Size.Width, form.Size.Height)
        Dim defaultSize As Drawing.Size = toolWindow.PreferredSize
        defaultSize = New Drawing.Size(Math.Max(form.Size.Width, defaultSize.Width), Math.Max(form.Size.Height, defaultSize.Height))
        defaultSize.Width = Math.Min(defaultSize.Width, radDock.Bounds.Width)
        defaultSize.Height = Math.Min(defaultSize.Height, radDock.Bounds.Height)
        toolWindow.Controls.Add(form)
        toolWindow.Text = form.Text
        ' The rectangle is centered on the dock's screen area, then moved so that it stays on the
        ' dock's screen.
        Dim screenRect As Drawing.Rectangle = DockHelper.CenterRect(radDock.RectangleToScreen(radDock.Bounds), defaultSize)

        Dim parentScreen As Screen = Screen.FromControl(radDock)
        If screenRect.X < parentScreen.Bounds.X Then
            screenRect.X = parentScreen.Bounds.X
        ElseIf screenRect.X + screenRect.Width > parentScreen.Bounds.X + parentScreen.Bounds.Width Then
            screenRect.X = parentScreen.Bounds.X + parentScreen.Bounds.Width - screenRect.Width
        End If
        If screenRect.Y < parentScreen.Bounds.Y Then
            screenRect.Y = parentScreen.Bounds.Y
        ElseIf screenRect.Y + screenRect.Height > parentScreen.Bounds.Y + parentScreen.Bounds.Height Then
            screenRect.Y = parentScreen.Bounds.Y + parentScreen.Bounds.Height - screenRect.Height
        End If

        radDock.FloatWindow(toolWindow, screenRect)
        If toolWindow.FloatingParent IsNot Nothing Then
            ' Sets the floating container's client area back to the form's original size.
            CType(toolWindow.FloatingParent, Form).ClientSize = prevSize
        End If

        Return toolWindow
    End Function

    Private Function DockAndAutoHide(ByVal form As Form, ByVal position As DockPosition) As DockWindow
        Dim hostWin As HostWindow = radDock.DockControl(form, position)
        Dim dockWin As DockWindow = hostWin
        ' Auto-hide collapses the docked window to a tab on the chosen edge.
        dockWin.DockState = DockState.AutoHide
        Return hostWin
    End Function

    ''' <summary>
    ''' Unknown forms are never grouped. Otherwise the method picks the visible tab strip holding
    ''' the most windows whose first child has the same category. For example, with two charts in
    ''' strip A and one in strip B, it picks A. OrderByDescending is stable, so on a tie the strip
    ''' found first wins.
    ''' </summary>
    Protected Overridable Function FindBestTabFor(ByVal category As FxbCategory) As DockTabStrip
        Dim strip As DockTabStrip = Nothing
        If category = FxbCategory.Unknown Then Return Nothing

        Dim dockWinTreeList As List(Of DockWindow) = DockHelper.GetDockWindows(radDock, True, radDock)
        Dim dockWinTabList = From x In dockWinTreeList Where x.DockTabStrip IsNot Nothing AndAlso x.DockTabStrip.Visible
        Dim dockWinList = From x In dockWinTabList _
                          Where x.HasChildren AndAlso Categorize(x.Controls(0)) = category
        Dim dictDockStripFormCount = From x In dockWinList Group By x.DockTabStrip Into Group, Count()
        Dim bestDock As Object = dictDockStripFormCount.OrderByDescending(Function(x) x.Count).FirstOrDefault()
        If bestDock IsNot Nothing Then
            strip = bestDock.DockTabStrip
        End If

        Return strip
    End Function


End Class
End Namespace
