Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports EvtaTro.Tools.Common.Services.Style
Imports EvtaTro.Tools.Common.Services.Style.Data
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' The workspace is saved and loaded again unchanged (windows, and styles with named, system and
''' ARGB colours and fonts), falls back to the shipped default when
''' the user's file is missing or broken, and hands 003's style service the XML it reads.
''' </summary>
Public Class WorkspacePersistenceTests

    Private Shared ReadOnly ShippedDefault As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings", "PTWorkspace.xml")

    ''' <summary>The styles reach the configuration when they initialize, as they do once the program has started.</summary>
    Shared Sub New()
        If ProTrader.Main.Main.config Is Nothing Then ProTrader.Main.Main.config = New ProTrader.config.PTConfiguration()
    End Sub

    Private Shared Function TempFile() As String
        Return Path.Combine(Path.GetTempPath(), "pt-workspace-" & Guid.NewGuid().ToString("N") & ".xml")
    End Function

    ''' <summary>A form as the workspace opens it, made like the program's PTForm.</summary>
    Public Class WorkspaceForm
        Inherits Form
        Public workspaceWindow As PTWorkspaceWindow

        Public Sub New(loadedByWorkspace As Boolean, dockableWindow As Boolean)
        End Sub
    End Class

    ''' <summary>Changed styles, and two forms opened in the main group as the screens open theirs.</summary>
    Private Shared Function ChangedWorkspace() As PTWorkspace
        Dim workspace As PTWorkspace = PTWorkspace.Load(Nothing, ShippedDefault)
        workspace.styles.window.backColor.SetFrom(Color.FromArgb(255, 10, 20, 30))
        workspace.styles.window.font.foreColor.SetFrom(SystemColors.ControlText)
        workspace.styles.grid.fontRow.SetFrom(New Font(FontFamily.GenericMonospace, 13, FontStyle.Italic))
        workspace.styles.calendar.todayBorderColor.SetFrom(Color.Gold)
        Dim group As PTWorkspaceWindowGroup = workspace.mainGroup
        group.AddForm(New WorkspaceForm(False, True) With {.Bounds = New Rectangle(10, 20, 300, 200)}, GetType(PTWorkspaceWinOrder), group.GetNewFormId())
        group.AddForm(New WorkspaceForm(False, True) With {.Bounds = New Rectangle(50, 60, 640, 480)}, GetType(PTWorkspaceWinReports), group.GetNewFormId())
        Return workspace
    End Function

    <Fact>
    Public Sub WorkspaceWithTwoWindowsAndChangedStylesLoadsBackEqual()
        Dim workspace As PTWorkspace = ChangedWorkspace()
        Dim file As String = TempFile()

        workspace.Save(file)
        Dim loaded As PTWorkspace = PTWorkspace.Load(file, ShippedDefault)

        Assert.Equal(workspace.SaveToString(), loaded.SaveToString())
        Assert.Equal({GetType(PTWorkspaceWinOrder), GetType(PTWorkspaceWinReports)}, loaded.mainGroup.windows.Select(Function(w) w.GetType()))
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), loaded.styles.window.backColor.ToColor().ToArgb())
        Assert.Equal(Color.Gold, loaded.styles.calendar.todayBorderColor.ToColor())
        Assert.True(loaded.styles.calendar.todayBorderColor.ToColor().IsNamedColor)
        Assert.Equal(SystemColors.ControlText, loaded.styles.window.font.foreColor.ToColor())
        Using font As Font = workspace.styles.grid.fontRow.ToFont(), other As New Font(FontFamily.GenericMonospace, 13)
            Assert.False(font <> loaded.styles.grid.fontRow)
            Assert.True(other <> loaded.styles.grid.fontRow)
        End Using

        Dim opened As New List(Of Tuple(Of Form, Guid))
        loaded.mainGroup.OpenForms(Sub(form, id) opened.Add(Tuple.Create(form, id)))
        Assert.Equal(workspace.mainGroup.windows.Select(Function(w) w.id), opened.Select(Function(o) o.Item2))
        Dim restored As WorkspaceForm = CType(opened(1).Item1, WorkspaceForm)
        restored.workspaceWindow.CopyTo(restored)
        Assert.Equal(New Rectangle(50, 60, 640, 480), restored.Bounds)
    End Sub

    <Fact>
    Public Sub MissingOrBrokenWorkspaceFileLoadsTheDefaultOne()
        Dim defaultFile As String = TempFile()
        ChangedWorkspace().Save(defaultFile)
        Dim broken As String = TempFile()
        File.WriteAllText(broken, "<PTWorkspace><styles><window>")

        For Each userFile As String In {TempFile(), broken}
            Dim loaded As PTWorkspace = PTWorkspace.Load(userFile, defaultFile)
            Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), loaded.styles.window.backColor.ToColor().ToArgb())
            Assert.Equal(2, loaded.mainGroup.windows.Count)
        Next

        Dim shipped As PTWorkspace = PTWorkspace.Load(broken, ShippedDefault)
        Assert.Empty(shipped.mainGroup.windows)
        Assert.NotNull(shipped.styles.calendar.headerFont.foreColor)
        Assert.NotNull(shipped.styles.dockWindow.dockedSelectedStyle.backColor)
        Assert.NotNull(PTWorkspace.Load(broken, broken).styles.grid.fontRow)
    End Sub

    ''' <summary>The defaults that Preferences offers, from a reset style, are those a new style starts with.</summary>
    <Fact>
    Public Sub ResetStylesGiveTheDefaultsOfANewStyle()
        Dim cash As New PTCashCntrlStyle
        cash.Reset()
        Assert.Equal(Color.DarkOrange, cash.quoteSelectedBorderColor.ToColor())
        Assert.Equal(Color.White, cash.quoteSpreadBorderColor.ToColor())

        Dim order As New PTWindowOrderStyle
        order.Reset()
        Assert.Equal(Color.Black, order.backColorDataDisplayBorder.ToColor())
    End Sub

    <Fact>
    Public Sub StyleServiceReadsTheStylesOfTheWorkspaceString()
        Dim workspace As PTWorkspace = ChangedWorkspace()
        Dim service As New StyleService(ShippedDefault)
        service.SetXMLOverride(workspace.SaveToString())

        Dim read As CommonStyle = service.CreateStyle(Of CommonStyle)()

        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), read.styles.window.backColor.ToCLRColor().ToArgb())
        Using expected As Font = workspace.styles.grid.fontRow.ToFont(), actual As Font = read.styles.grid.fontRow.ToCLRFont()
            Assert.Equal(expected, actual)
        End Using
    End Sub

End Class
