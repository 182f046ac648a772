Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Namespace Controls

    ''' <summary>A tab of the main window; its windows dock in the tab's own dock.</summary>
    Public Class PTTabItem
        Inherits TabItem

        Public ReadOnly DockManager As PTRadDock
        Public ReadOnly Positioner As workspace.PTPositioner

        Public Sub New(ByVal title As String)
            MyBase.New(title)
            DockManager = New PTRadDock(Nothing)
            ContentPanel.Controls.Add(DockManager)
            Positioner = New workspace.PTPositioner(DockManager)
        End Sub

        ''' <summary>The workspace ids of the forms docked in this tab or floating from it.</summary>
        Public Function WindowIds() As List(Of Guid)
            Dim ids As New List(Of Guid)
            Dim owner As Form = DockManager.FindForm()
            Dim hosts As IEnumerable(Of Control) = If(owner Is Nothing, {}, owner.OwnedForms)
            For Each host As Control In hosts.Concat({DockManager})
                For Each window As DockWindow In DockHelper.GetDockWindows(host, True, DockManager)
                    Dim settings As FormSettings = If(window.HasChildren, TryCast(window.Controls(0).Tag, FormSettings), Nothing)
                    If settings IsNot Nothing Then ids.Add(settings.DockWorkspaceWindowMapperId)
                Next
            Next
            Return ids
        End Function

    End Class

End Namespace
