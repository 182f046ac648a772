Namespace Controls

    ''' <summary>
    ''' The panel the screens lay their controls on; PTForm gives it the window style of a panel.
    ''' </summary>
    Public Class PTXtraPanel
        Inherits Panel
    End Class

End Namespace
