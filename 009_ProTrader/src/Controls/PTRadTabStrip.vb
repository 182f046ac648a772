' Tab strip that applies a fixed tab theme when it loads and raises the persistence Changed event
' after a tab is selected, a child control is added or a child control is removed. Each raise
' happens after the base handling, so subscribers see the updated strip.
Imports System.Xml.Serialization
Imports Telerik.WinControls.UI

Namespace Controls
Public Class PTRadTabStrip
    Inherits RadTabStrip
    Implements Models.Workspace.IPersistence

    Public Event Changed(obj As Object, e As System.EventArgs) Implements Models.Workspace.IPersistence.Changed

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The theme is set after the base load has run, which overrides any theme chosen at design
    ''' time.
    ''' </summary>
    Protected Overrides Sub OnLoad(desiredSize As System.Drawing.Size)
        MyBase.OnLoad(desiredSize)

        Me.ThemeClassName = "Telerik.WinControls.UI.RadTabStrip"
        Me.ThemeName = "Tab Silver"
    End Sub

    Protected Overrides Sub OnTabSelected(args As Telerik.WinControls.UI.TabEventArgs)
        MyBase.OnTabSelected(args)
        RaiseEvent Changed(Me, New System.EventArgs)
    End Sub

    Protected Overrides Sub OnControlAdded(e As Windows.Forms.ControlEventArgs)
        MyBase.OnControlAdded(e)
        RaiseEvent Changed(Me, New System.EventArgs)
    End Sub

    Protected Overrides Sub OnControlRemoved(e As Windows.Forms.ControlEventArgs)
        MyBase.OnControlRemoved(e)
        RaiseEvent Changed(Me, New System.EventArgs)
    End Sub
End Class
End Namespace
