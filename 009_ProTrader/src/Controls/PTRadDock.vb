' Hosts the application's docking layout and raises the persistence Changed event whenever that
' layout may have changed. It also replaces the RadDock menu texts with the application's own
' strings. Changed fires when a window is added, removed or closed, when a tracked window is
' resized, when a dock state changes, and when the active window changes inside a tab strip that
' holds more than one panel. Every raise first recolours the split containers from the workspace
' style. When a window's context menu opens, the "Hidden" entry is collapsed and a rename entry
' tagged with the active window is added; clicking that entry raises EditWindowCaptionClick.
' Title-bar styling is switched on for the incoming active window and for auto-hide windows while
' they show, and switched off again when they lose focus or hide.
Imports Models.Workspace
Imports ProTrader.workspace
Imports System.Xml.Serialization
Imports Telerik.WinControls.Localization
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
Imports Telerik.WinControls.UI.Localization
Imports EvtaTro.ProTrader.Model.Interfaces

Namespace Controls
Partial Public Class PTRadDock
    Inherits RadDock
    Implements IPersistence

    Public Event Changed(obj As Object, e As EventArgs) Implements IPersistence.Changed
    Public Event EditWindowCaptionClick As EventHandler

    ''' <summary>
    ''' Runs once before the first instance is built and swaps the provider process-wide, so every
    ''' RadDock in the process, not just this subclass, takes its texts from
    ''' PTRadDockLocalizationProvider from then on.
    ''' </summary>
    Shared Sub New()
        LocalizationProvider(Of RadDockLocalizationProvider).CurrentProvider = mPTRadDockLocalizationProvider
    End Sub

    ''' <summary>
    ''' The message box is only used to report exceptions caught in the style handlers below; if it
    ''' is Nothing, those exceptions are swallowed silently.
    ''' </summary>
    Public Sub New(ByRef msgBox As IMessageBox)
        mMsgBox = msgBox

        Me.MainDocumentContainerVisible = False
        Me.Dock = DockStyle.Fill
        Me.ThemeName = "Office2007Silver"

        ' The menu handler is attached per instance, and Dispose detaches the same delegate.
        Dim contextMenuService As ContextMenuService = Me.GetService(Of ContextMenuService)()
        If contextMenuService IsNot Nothing Then
            AddHandler contextMenuService.ContextMenuDisplaying, AddressOf DockWindowContextMenu_DropDownOpening
        End If

        EnableTheming = False
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        Dim contextMenuService As ContextMenuService = Me.GetService(Of ContextMenuService)()
        If contextMenuService IsNot Nothing Then
            RemoveHandler contextMenuService.ContextMenuDisplaying, AddressOf DockWindowContextMenu_DropDownOpening
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Each added window gets a Resize handler so that size changes also reach Changed;
    ''' OnDockWindowClosed detaches it again.
    ''' </summary>
    Protected Overrides Sub OnDockWindowAdded(e As DockWindowEventArgs)
        AddHandler e.DockWindow.Resize, AddressOf DockWindow_ReSize
        MyBase.OnDockWindowAdded(e)
        OnChanged()
    End Sub

    Protected Overrides Sub OnDockWindowRemoved(e As DockWindowEventArgs)
        MyBase.OnDockWindowRemoved(e)
        OnChanged()
    End Sub

    ''' <summary>
    ''' A failure while styling the window is reported but does not stop the base handling or the
    ''' Changed notification that follow.
    ''' </summary>
    Protected Overrides Sub OnDockStateChanged(e As DockWindowEventArgs)
        Try
            If Not e.DockWindow Is Nothing Then
                e.DockWindow.SetDockWindowStyle()
            End If
        Catch ex As Exception
            If Not mMsgBox Is Nothing Then
                mMsgBox.ErrorMsg(ex)
            End If
        End Try
        MyBase.OnDockStateChanged(e)
        OnChanged()
    End Sub

    Protected Overrides Sub OnDockWindowClosed(e As DockWindowEventArgs)
        RemoveHandler e.DockWindow.Resize, AddressOf DockWindow_ReSize
        MyBase.OnDockWindowClosed(e)
        OnChanged()
    End Sub

    ''' <summary>
    ''' Styling the incoming window True here pairs with OnActiveWindowChanging, which styles the
    ''' outgoing window False. Changed is raised only when the strip has more than one tab panel, so
    ''' switching among three tabs raises it, while activating a lone window does not.
    ''' </summary>
    Protected Overrides Sub OnActiveWindowChanged(e As DockWindowEventArgs)
        Try
            If Not e.DockWindow Is Nothing Then
                e.DockWindow.SetDockWindowStyle(True)
                If Not e.DockWindow.TabStrip Is Nothing Then
                    If Not e.DockWindow.TabStrip.TabPanels Is Nothing Then
                        If e.DockWindow.TabStrip.TabPanels.Count > 1 Then
                            OnChanged()
                        End If
                    End If
                End If
                ' The caption is refreshed from the hosted control only when the first child
                ' implements IPTRadDockHostedControl; other windows keep their text.
                If e.DockWindow.Controls.Count > 0 Then
                    Dim control As IPTRadDockHostedControl = TryCast(e.DockWindow.Controls(0), IPTRadDockHostedControl)
                    If control IsNot Nothing Then
                        e.DockWindow.Text = control.CaptionText
                    End If
                End If
            End If
        Catch ex As Exception
            If Not mMsgBox Is Nothing Then
                mMsgBox.ErrorMsg(ex)
            End If
        End Try
        MyBase.OnActiveWindowChanged(e)
    End Sub

    Protected Overrides Sub OnActiveWindowChanging(e As DockWindowCancelEventArgs)
        ' The base call runs first so that a handler can set Cancel; a cancelled change leaves the
        ' current active window's style untouched.
        MyBase.OnActiveWindowChanging(e)
        Try
            If Not e.Cancel AndAlso e.DockWindow.DockManager.ActiveWindow IsNot Nothing Then
                e.DockWindow.DockManager.ActiveWindow.SetDockWindowStyle(False)
            End If
        Catch ex As Exception
            If Not mMsgBox Is Nothing Then
                mMsgBox.ErrorMsg(ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The main form's tab strip menu is cleared every time a dock menu opens.
    ''' </summary>
    Private Sub DockWindowContextMenu_DropDownOpening(sender As Object, ByVal e As ContextMenuDisplayingEventArgs)
        Main.Main.mainForm.MainTabStrip.ContextMenuStrip = Nothing

        ' Only the first item named "Hidden" (compared case-insensitively) is collapsed; the loop
        ' stops there.
        For Each item As RadMenuItemBase In e.MenuItems
            If item.Name.Equals("Hidden", StringComparison.OrdinalIgnoreCase) Then
                item.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
                Exit For
            End If
        Next

        ' A fresh rename item is built on each opening. Its Tag captures the window that was
        ' active when the menu opened, which may be Nothing.
        Dim editWindowCaptionMenuItem As New RadMenuItem
        editWindowCaptionMenuItem.Tag = DirectCast(sender, ContextMenuService).DockManager.ActiveWindow
        editWindowCaptionMenuItem.Text = Main.Main.Strings.GetValue("menu.edit.active.dock.window.title")
        AddHandler editWindowCaptionMenuItem.Click, AddressOf EditWindowCaptionMenuItem_Click
        e.MenuItems.Add(editWindowCaptionMenuItem)

        Dim menuStyle As PTMainMenuStyle = Main.Main.workspace.styles.mainForm.menuStyle
        ' Every RadMenuItem, including the rename item just added, is styled; other items are skipped.
        ' This also builds a new Font per item on every opening.
        For Each menuItem As RadMenuItemBase In e.MenuItems
            Dim item As RadMenuItem = TryCast(menuItem, RadMenuItem)
            If item Is Nothing Then Continue For
            item.Font = menuStyle.font.ToFont()
            item.ForeColor = menuStyle.font.foreColor.ToColor()
            item.GetChildByTypeAndClass(Of Telerik.WinControls.Primitives.FillPrimitive)("RadMenuItemFillPrimitive").BackColor = menuStyle.backColor.ToColor()
        Next
    End Sub

    ''' <summary>
    ''' Raises EditWindowCaptionClick with the tagged DockWindow as sender, or with the menu item
    ''' itself when no window was active. The item then unhooks its own handler, so each item fires
    ''' at most once.
    ''' </summary>
    Private Sub EditWindowCaptionMenuItem_Click(sender As Object, e As EventArgs)
        Dim item As RadMenuItem = DirectCast(sender, RadMenuItem)
        If Not item.Tag Is Nothing Then
            RaiseEvent EditWindowCaptionClick(DirectCast(item.Tag, DockWindow), e)
        Else
            RaiseEvent EditWindowCaptionClick(sender, e)
        End If
        RemoveHandler item.Click, AddressOf EditWindowCaptionMenuItem_Click
    End Sub

    ''' <summary>
    ''' Every Resize event of a tracked window raises Changed, so one drag can produce many
    ''' notifications.
    ''' </summary>
    Private Sub DockWindow_ReSize(sender As Object, e As EventArgs)
        OnChanged()
    End Sub

    ''' <summary>
    ''' The flag is passed to both SetTitleBarStyle overloads, and OnAutoHideWindowHidden reverses
    ''' it with False.
    ''' </summary>
    Protected Overrides Sub OnAutoHideWindowDisplaying(e As AutoHideWindowDisplayingEventArgs)
        e.DockWindow.SetTitleBarStyle(True)
        e.DockWindow.SetTitleBarStyle(True, Nothing)
        MyBase.OnAutoHideWindowDisplaying(e)
    End Sub

    Protected Overrides Sub OnAutoHideWindowHidden(e As DockWindowEventArgs)
        e.DockWindow.SetTitleBarStyle(False)
        e.DockWindow.SetTitleBarStyle(False, Nothing)
        MyBase.OnAutoHideWindowHidden(e)
    End Sub

    ''' <summary>
    ''' Splitter colours are reapplied before subscribers run, so listeners always see the restyled
    ''' layout.
    ''' </summary>
    Private Sub OnChanged()
        ApplySplitterStyles()
        RaiseEvent Changed(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' The colour is read from the workspace at call time. Because this is Friend, other code can
    ''' re-run it after a style change.
    ''' </summary>
    Friend Sub ApplySplitterStyles()
        ApplySplitterStyles(Me.Controls, Main.Main.workspace.styles.dockWindow.splitterBackColor.ToColor())
    End Sub

    ''' <summary>
    ''' The recursion descends only into RadSplitContainer children. A chain dock → split → split
    ''' colours both splits, but a split container nested under any other control type is never
    ''' reached.
    ''' </summary>
    Private Shared Sub ApplySplitterStyles(ByVal controls As Windows.Forms.Control.ControlCollection, ByVal backColor As Color)
        For Each control As Control In controls
            If TypeOf control Is RadSplitContainer Then
                ApplySplitterStyle(DirectCast(control, RadSplitContainer), backColor)
                ApplySplitterStyles(control.Controls, backColor)
            End If
        Next
    End Sub

    ''' <summary>The splitters between a container's panels show the container's back colour.</summary>
    Private Shared Sub ApplySplitterStyle(ByVal container As RadSplitContainer, ByVal backColor As Color)
        container.BackColor = backColor
    End Sub

    ''' <summary>
    ''' In VB, shared field initialisers run before the body of the shared constructor, so the
    ''' instance already exists when it is assigned there.
    ''' </summary>
    Private Shared ReadOnly mPTRadDockLocalizationProvider As New PTRadDockLocalizationProvider
    Private mMsgBox As IMessageBox

    Public isInitialized As Boolean = False
    Public isShown As Boolean = False
End Class

''' <summary>
''' Maps the ten dock context-menu ids below to keys in the application's string table; any other id
''' falls back to Telerik's built-in text.
''' </summary>
Public Class PTRadDockLocalizationProvider
    Inherits RadDockLocalizationProvider

    Public Const MenuFloatingId As String = "ContextMenuFloating"
    Public Const MenuDockableId As String = "ContextMenuDockable"
    Public Const MenuTabbedDocumentId As String = "ContextMenuTabbedDocument"
    Public Const MenuAutoHideId As String = "ContextMenuAutoHide"
    Public Const MenuHideId As String = "ContextMenuHide"
    Public Const MenuCloseId As String = "ContextMenuClose"
    Public Const MenuCloseAllButThisId As String = "ContextMenuCloseAllButThis"
    Public Const MenuCloseAllId As String = "ContextMenuCloseAll"
    Public Const MenuNewHorizontalTabGroupId As String = "ContextMenuNewHorizontalTabGroup"
    Public Const MenuNewVerticalTabGroupId As String = "ContextMenuNewVerticalTabGroup"

    Public Overrides Function GetLocalizedString(ByVal Id As String) As String
        Select Case Id
            Case MenuFloatingId
                Return Main.Main.Strings.GetValue("dock.context.menu.floating")
            Case MenuDockableId
                Return Main.Main.Strings.GetValue("dock.context.menu.dockable")
            Case MenuTabbedDocumentId
                Return Main.Main.Strings.GetValue("dock.context.menu.tabbed.document")
            Case MenuAutoHideId
                Return Main.Main.Strings.GetValue("dock.context.menu.auto.hide")
            Case MenuHideId
                Return Main.Main.Strings.GetValue("dock.context.menu.hide")
            Case MenuCloseId
                Return Main.Main.Strings.GetValue("dock.context.menu.close")
            Case MenuCloseAllButThisId
                Return Main.Main.Strings.GetValue("dock.context.menu.close.all.but.this")
            Case MenuCloseAllId
                Return Main.Main.Strings.GetValue("dock.context.menu.close.all")
            Case MenuNewHorizontalTabGroupId
                Return Main.Main.Strings.GetValue("dock.context.menu.new.horizontal.tab.group")
            Case MenuNewVerticalTabGroupId
                Return Main.Main.Strings.GetValue("dock.context.menu.new.vertical.tab.group")
            Case Else
                Return MyBase.GetLocalizedString(Id)
        End Select
    End Function
End Class
End Namespace
