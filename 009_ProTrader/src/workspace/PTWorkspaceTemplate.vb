Imports System.IO
Imports System.Xml.Serialization

Namespace workspace

    ''' <summary>A workspace the user can start a new one from, as the configuration lists it.</summary>
    Public Class PTWorkspaceTemplate
        Public name As String
        Public isBlank As Boolean
        ''' <summary>May hold escapes such as \n, which the new-workspace screen turns into line breaks.</summary>
        Public Description As String
        ''' <summary>The windows a workspace made from the template opens, kept as a workspace group keeps them; a blank template has none.</summary>
        <XmlArrayItem("window")>
        Public windows As New List(Of PTWorkspaceWindow)

        Private Shared ReadOnly mSerializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(PTWorkspaceWindowGroup), PTWorkspaceWindow.WindowTypes()))

        ''' <summary>
        ''' A group of copies of the windows (through the XML, so the template keeps its own), each
        ''' with a new id, marked as coming from the template.
        ''' </summary>
        Public Function NewGroup() As PTWorkspaceWindowGroup
            Using text As New StringWriter()
                mSerializer.Value.Serialize(text, New PTWorkspaceWindowGroup With {.windows = windows})
                Dim group As PTWorkspaceWindowGroup = CType(mSerializer.Value.Deserialize(New StringReader(text.ToString())), PTWorkspaceWindowGroup)
                group.fromTemplate = True
                group.windows.ForEach(Sub(window) window.id = group.GetNewFormId())
                Return group
            End Using
        End Function
    End Class

End Namespace
