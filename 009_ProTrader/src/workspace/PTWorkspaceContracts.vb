Namespace workspace

    ''' <summary>The kind of window, which decides where a new window is docked.</summary>
    Public Enum FxbCategory
        Unknown
        Blotter
        Chart
        Quote
        Tool
        Trading
    End Enum

    ''' <summary>
    ''' A style section of the workspace. Initialize fills what a loaded file left out; Reset puts
    ''' every value back to its default.
    ''' </summary>
    Public Interface IPTStyle
        Sub Initialize()
        Sub Reset()
    End Interface

    Public Interface IPTWorkspaceItem(Of T)
        Sub SetFrom(ByRef source As T)
        Sub CopyTo(ByRef target As T)
        Function IsEqual(ByRef other As T) As Boolean
    End Interface

    ''' <summary>Places a new form in the main window.</summary>
    Public Interface IPTPositioner
        Sub DisplayForm(form As Form, guid As Guid)
    End Interface

End Namespace
