''' <summary>
''' What the main window keeps about a form it hosts, stored in the form's Tag: the dock window
''' and tab holding it, and the id of its workspace window.
''' </summary>
Public Class FormSettings

    Public AssociatedDockWindow As Telerik.WinControls.UI.Docking.DockWindow
    Public AssociatedTab As Controls.PTTabItem
    ''' <summary>Set when the form's own closing was cancelled, so its dock window stays open.</summary>
    Public IsFormCloseCancelled As Boolean
    Public DockWorkspaceWindowMapperId As Guid
    ''' <summary>Set when the user gave the window a title of their own.</summary>
    Public TitleSetByUser As Boolean

    ''' <summary>A form's title follows the language unless the user renamed its window.</summary>
    Public Shared Function AllowWindowTitleChangeOnLanguageChange(ByVal tag As Object) As Boolean
        Dim settings As FormSettings = TryCast(tag, FormSettings)
        Return settings Is Nothing OrElse Not settings.TitleSetByUser
    End Function

End Class
