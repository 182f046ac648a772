Imports System.Xml.Serialization

Namespace workspace

    ''' <summary>
    ''' One window of the workspace as the XML keeps it: its id, the form it shows and where it
    ''' stood. Subclasses keep what their form needs besides (a grid layout, a product...).
    ''' </summary>
    Public MustInherit Class PTWorkspaceWindow

        Public id As Guid
        ''' <summary>The full name of the form's class.</summary>
        Public formType As String
        Public left, top, width, height As Integer

        ''' <summary>Whether the window may be opened for the current user; False leaves it closed.</summary>
        Public Overridable ReadOnly Property IsWindowEnabled As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Makes the form, tied to this window, with what the workspace kept applied when it loads.</summary>
        Public Function CreateForm() As Form
            Dim form As Form = CreateFormCore()
            Attach(form)
            Return form
        End Function

        ''' <summary>The form is made as loaded by the workspace and dockable.</summary>
        Protected Overridable Function CreateFormCore() As Form
            Return CType(Activator.CreateInstance(Type.GetType(formType, True), New Object() {True, True}), Form)
        End Function

        ''' <summary>Ties the form to this window, so the form calls CopyTo when it loads.</summary>
        Friend Sub Attach(ByVal form As Form)
            Dim target As Object = form
            target.workspaceWindow = Me
        End Sub

        ''' <summary>Called by the form when it loads.</summary>
        Public Sub CopyTo(ByVal form As Form)
            CopyToCore(form)
        End Sub

        Protected Overridable Sub CopyToCore(ByVal target As Form)
            If width > 0 AndAlso height > 0 Then target.Bounds = New Rectangle(left, top, width, height)
        End Sub

        Public Overridable Sub SetFrom(ByRef source As Form)
            formType = source.GetType().FullName
            Dim normal As Rectangle = NormalBounds(source)
            left = normal.Left
            top = normal.Top
            width = normal.Width
            height = normal.Height
        End Sub

        Public Overridable Function IsEqual(ByRef source As Form) As Boolean
            Return formType = source.GetType().FullName AndAlso New Rectangle(left, top, width, height) = NormalBounds(source)
        End Function

        Private Shared Function NormalBounds(ByVal form As Form) As Rectangle
            Return If(form.WindowState = FormWindowState.Normal, form.Bounds, form.RestoreBounds)
        End Function

        ''' <summary>Every subclass in the program, for the XML serializer.</summary>
        Friend Shared Function WindowTypes() As Type()
            Return GetType(PTWorkspaceWindow).Assembly.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(PTWorkspaceWindow)) AndAlso Not t.IsAbstract).ToArray()
        End Function

    End Class

    ''' <summary>An order ticket.</summary>
    Public Class PTWorkspaceWinOrder
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>An option quotes window.</summary>
    Public Class PTWorkspaceWinOptionQuotes
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>A reports window.</summary>
    Public Class PTWorkspaceWinReports
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>A chart window.</summary>
    Public Class PTWorkspaceWinChartFX
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>An LP configuration window.</summary>
    Public Class PTWorkspaceWinConfiguration
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>The customise display window.</summary>
    Public Class PTWorkspaceWinPreferences
        Inherits PTWorkspaceWindow
    End Class

End Namespace
