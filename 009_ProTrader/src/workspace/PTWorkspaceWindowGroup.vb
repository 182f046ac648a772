Imports System.Xml.Serialization

Namespace workspace

    ''' <summary>
    ''' The windows of the workspace. A form opened through the group is tied to its window, so
    ''' saving the workspace records where the form stands now; closing the form drops the window.
    ''' </summary>
    Public Class PTWorkspaceWindowGroup

        <XmlArrayItem("window")>
        Public windows As New List(Of PTWorkspaceWindow)

        ''' <summary>True while the group opens its windows; forms may not close meanwhile.</summary>
        <XmlIgnore> Public loading As Boolean
        ''' <summary>True when the group came from a workspace template.</summary>
        <XmlIgnore> Public fromTemplate As Boolean

        Private ReadOnly mForms As New Dictionary(Of PTWorkspaceWindow, Form)

        Public Function GetNewFormId() As Guid
            Return Guid.NewGuid()
        End Function

        ''' <summary>
        ''' Adds a window of windowType for a form opened by the user. The form is tied to it once
        ''' loaded: it loads as a new form, without a workspace window.
        ''' </summary>
        Public Sub AddForm(ByVal form As Form, ByVal windowType As Type, ByVal id As Guid)
            Dim window As PTWorkspaceWindow = CType(Activator.CreateInstance(windowType), PTWorkspaceWindow)
            window.id = id
            window.formType = PTWorkspaceWindow.FormTypeName(form)
            windows.Add(window)
            Track(window, form)
            AddHandler form.Load, Sub() window.Attach(form)
        End Sub

        ''' <summary>
        ''' Opens the form of each window the user may see, and hands it to display with its id; a
        ''' screen, once loaded, gets OnWorkspaceLoad.
        ''' </summary>
        Public Sub OpenForms(ByVal display As Action(Of Form, Guid))
            loading = True
            Try
                For Each window As PTWorkspaceWindow In windows.ToArray()
                    If window.IsWindowEnabled Then
                        Dim form As Form = window.CreateForm()
                        Track(window, form)
                        Dim screen As Forms.PTForm = TryCast(form, Forms.PTForm)
                        If screen IsNot Nothing Then AddHandler screen.Load, Sub() screen.BeginInvoke(New MethodInvoker(AddressOf screen.OnWorkspaceLoad))
                        display(form, window.id)
                    End If
                Next
            Finally
                loading = False
            End Try
        End Sub

        ''' <summary>Closes the open forms (through their dock windows where they have them), which drops their windows.</summary>
        Public Sub CloseForms()
            For Each form As Form In mForms.Values.ToArray()
                Dim settings As FormSettings = TryCast(form.Tag, FormSettings)
                If settings IsNot Nothing AndAlso settings.AssociatedDockWindow IsNot Nothing Then settings.AssociatedDockWindow.Close() Else form.Close()
            Next
        End Sub

        ''' <summary>Records the state of every open form in its window.</summary>
        Public Sub UpdateFromForms()
            For Each pair As KeyValuePair(Of PTWorkspaceWindow, Form) In mForms
                pair.Key.SetFrom(pair.Value)
            Next
        End Sub

        ''' <summary>Prepares a form to be hosted in a dock window rather than standing on its own.</summary>
        Public Sub SetFormDockableProperties(ByVal form As Form)
            form.TopLevel = False
            form.FormBorderStyle = FormBorderStyle.None
            form.Dock = DockStyle.Fill
        End Sub

        Private Sub Track(ByVal window As PTWorkspaceWindow, ByVal form As Form)
            mForms(window) = form
            AddHandler form.FormClosed, Sub()
                                            mForms.Remove(window)
                                            windows.Remove(window)
                                        End Sub
        End Sub

    End Class

End Namespace
