Imports System.IO
Imports System.Windows.Forms
Imports ProTrader.config
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports ProTrader.workspace
Imports Xunit

' The program's state (Main's configuration, texts and workspace, the data folder) is shared, so
' the tests run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window as the program starts it: the tabs, the windows in them and the tool strips
''' the user left come back after a restart, and sound files are kept by name only when they lie
''' in the sounds folder itself; a workspace template's windows replace the workspace's.
''' </summary>
Public Class MainWindowTests
    Implements IClassFixture(Of TradingServerTests.StandIn)

    Private ReadOnly _standIn As TradingServerTests.StandIn

    Public Sub New(standIn As TradingServerTests.StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>The program logged in, in the client's application domain.</summary>
    Public Class Program
        Inherits ScreenProgram

        ''' <summary>
        ''' Opens Alerts, then loads the configuration's default template as New workspace does on
        ''' OK: whether Alerts closed, the workspace's windows, the screens open and whether each
        ''' counts as made by a template load.
        ''' </summary>
        Public Function DefaultTemplateLoaded() As Object()
            Start()
            Try
                Dim alerts As PTFormAlerts = Open(Of PTFormAlerts)(_main.OrdersToolStrip, "Alerts")
                _main.LoadTemplate(ProTrader.Main.Main.config.workspaceTemplates.general.Single(Function(t) t.name = "default"))
                Application.DoEvents()
                Dim screens As PTForm() = All().OfType(Of PTForm)().Distinct().ToArray()
                Return {alerts.IsDisposed, String.Join(",", ProTrader.Main.Main.workspace.mainGroup.windows.Select(Function(w) w.GetType().Name)),
                        String.Join(",", screens.Select(Function(f) f.GetType().Name).OrderBy(Function(n) n)), screens.All(Function(f) f.createdByTemplateLoad)}
            Finally
                [Stop]()
            End Try
        End Function
    End Class

    ''' <summary>A form as the workspace opens it.</summary>
    Public Class TabForm
        Inherits Form
        Public Sub New(loadedByWorkspace As Boolean, dockableWindow As Boolean)
            Text = "tab form"
        End Sub
    End Class

    ''' <summary>What Sub Main does before it runs the main window, then the window shown.</summary>
    Private Shared Function Start() As PTFormMain
        ProTrader.Main.Main.config = PTConfiguration.Load()
        ProTrader.Main.Main.Strings = New ProTrader.Strings.PTStrings(PTConfiguration.SettingsFolder, "en")
        ProTrader.Main.Main.workspace = PTWorkspace.Load(ProTrader.Main.Main.config.userWorkspaceFile, ProTrader.Main.Main.config.defaultStylesFile)
        Dim form As New PTFormMain
        ProTrader.Main.Main.mainForm = form
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub TabsTheirWindowsAndToolStripsComeBackAfterARestart()
        PTConfiguration.DataFolder = Path.Combine(Path.GetTempPath(), "pt-main-" & Guid.NewGuid().ToString("N"))
        Dim first As PTFormMain = Start()
        Assert.Equal({"Workspace"}, first.MainTabStrip.Items.Select(Function(t) t.Text))

        first.AddNewTabMenuItem.PerformClick()
        first.MainTabStrip.SelectedTab.Text = "EURUSD desk"
        first.OpenPTFormInWorkspace(New TabForm(False, True), GetType(PTWorkspaceWinOrder))
        first.ChartsToolStrip.Visible = False
        first.MainTabStrip.SelectedTab = first.MainTabStrip.Items(0)
        Dim id As Guid = ProTrader.Main.Main.workspace.mainGroup.windows.Single().id
        first.Close()
        Dim second As PTFormMain = Start()

        Assert.Equal({"Workspace", "EURUSD desk"}, second.MainTabStrip.Items.Select(Function(t) t.Text))
        Assert.Same(second.MainTabStrip.Items(0), second.MainTabStrip.SelectedTab)
        Assert.Empty(CType(second.MainTabStrip.Items(0), PTTabItem).WindowIds())
        Assert.Equal({id}, CType(second.MainTabStrip.Items(1), PTTabItem).WindowIds())
        Assert.False(second.ChartsToolStrip.Visible)
        Assert.True(second.QuotesToolStrip.Visible)
        second.Close()
    End Sub

    <Fact>
    Public Sub ATemplatesWindowsReplaceTheWorkspacesWindows()
        Assert.Equal(New Object() {True, "PTWorkspaceWinCashQuotes,PTWorkspaceWinOpenPositions,PTWorkspaceWinAccountsGrid", "PTFormAccounts,PTFormCashQuotes,PTFormOpenPositions", True},
                     _standIn.InClientDomain(Of Program)().DefaultTemplateLoaded())
    End Sub

    <Fact>
    Public Sub FileIsContainedOnlyInItsOwnFolder()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "sounds")
        Assert.True(ProTrader.Main.Main.FileContainedInFolder(Path.Combine(folder, "ding.wav"), folder & Path.DirectorySeparatorChar))
        Assert.True(ProTrader.Main.Main.FileContainedInFolder(Path.Combine(folder, "..", "sounds", "ding.wav"), folder))
        Assert.False(ProTrader.Main.Main.FileContainedInFolder(Path.Combine(folder, "old", "ding.wav"), folder))
        Assert.False(ProTrader.Main.Main.FileContainedInFolder(Path.Combine(Path.GetTempPath(), "sounds2", "ding.wav"), folder))
    End Sub

End Class
