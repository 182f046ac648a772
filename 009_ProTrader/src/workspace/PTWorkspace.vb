Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace workspace

    ''' <summary>
    ''' The user's workspace: the styles of every screen, the windows open in the main window and
    ''' their layout. It is kept as XML with the root PTWorkspace and the styles under
    ''' PTWorkspace/styles, where 003's StyleService reads them as well.
    ''' </summary>
    <XmlRoot("PTWorkspace")>
    Partial Public Class PTWorkspace

        Public Delegate Sub OnStyleChangeEventHandler()

        ''' <summary>Raised by ApplyStyles, for every window to take the new styles.</summary>
        Public Event OnStyleChange As OnStyleChangeEventHandler
        ''' <summary>Raised when the texts have changed to another language.</summary>
        Public Event OnLanguageUpdate()

        Public styles As PTWorkspaceStyles
        Public mainGroup As New PTWorkspaceWindowGroup
        ''' <summary>The main window: its place, tool strips and tabs.</summary>
        Public mainWindow As New PTWorkspaceWinMain
        ''' <summary>Where the customise display window last stood.</summary>
        Public preferencesForm As New PTWorkspaceWinPreferences

        ''' <summary>Set when the user changed something that is not saved yet.</summary>
        <XmlIgnore> Public changed As Boolean

        Private Shared ReadOnly mSerializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(PTWorkspace), PTWorkspaceWindow.WindowTypes()))

        ''' <summary>
        ''' Hands the styles to every window. When the configured language is no longer the one of
        ''' the texts, the texts change first and OnLanguageUpdate announces it.
        ''' </summary>
        Public Sub ApplyStyles()
            Dim texts As Strings.PTStrings = Main.Main.Strings
            If texts IsNot Nothing AndAlso Main.Main.config IsNot Nothing AndAlso texts.language <> Main.Main.config.parameters.language Then
                texts.SetLanguage(Main.Main.config.parameters.language)
                RaiseEvent OnLanguageUpdate()
            End If
            RaiseEvent OnStyleChange()
        End Sub

        ''' <summary>
        ''' The whole workspace as XML, with the open windows as they stand now. It has no XML
        ''' declaration, so it can be written to a file in any encoding.
        ''' </summary>
        Public Function SaveToString() As String
            mainGroup.UpdateFromForms()
            Dim names As New XmlSerializerNamespaces()
            names.Add("", "")
            Using text As New StringWriter()
                Using writer As XmlWriter = XmlWriter.Create(text, New XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = True})
                    mSerializer.Value.Serialize(writer, Me, names)
                End Using
                Return text.ToString()
            End Using
        End Function

        Public Sub Save(ByVal fileName As String)
            Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(fileName))
            Directory.CreateDirectory(folder)
            File.WriteAllText(fileName, SaveToString())
            changed = False
        End Sub

        ''' <summary>
        ''' The workspace of fileName; when that file is missing or cannot be read, the one of
        ''' defaultFile; when that fails too, the default styles. Whatever a file left out gets its
        ''' default.
        ''' </summary>
        Public Shared Function Load(ByVal fileName As String, ByVal defaultFile As String) As PTWorkspace
            Dim workspace As PTWorkspace = Nothing
            For Each file As String In {fileName, defaultFile}
                workspace = Read(file)
                If workspace IsNot Nothing Then Exit For
            Next
            If workspace Is Nothing Then workspace = New PTWorkspace
            If workspace.styles Is Nothing Then workspace.styles = New PTWorkspaceStyles
            If workspace.mainGroup Is Nothing Then workspace.mainGroup = New PTWorkspaceWindowGroup
            If workspace.mainWindow Is Nothing Then workspace.mainWindow = New PTWorkspaceWinMain
            If workspace.preferencesForm Is Nothing Then workspace.preferencesForm = New PTWorkspaceWinPreferences
            workspace.styles.Initialize()
            workspace.priceAlerts.items.ForEach(AddressOf workspace.priceAlerts.Watch)
            Return workspace
        End Function

        Private Shared Function Read(ByVal fileName As String) As PTWorkspace
            If String.IsNullOrEmpty(fileName) OrElse Not IO.File.Exists(fileName) Then Return Nothing
            Try
                Using reader As XmlReader = XmlReader.Create(fileName)
                    Return CType(mSerializer.Value.Deserialize(reader), PTWorkspace)
                End Using
            Catch ex As InvalidOperationException
                Return Nothing
            Catch ex As XmlException
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
