Namespace Controls

    ''' <summary>The host of the presentation's WPF views on a WinForms screen.</summary>
    Public Class PTWPFElementHost
        Inherits System.Windows.Forms.Integration.ElementHost
    End Class

End Namespace
