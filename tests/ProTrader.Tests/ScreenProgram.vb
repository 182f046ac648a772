Imports System.IO
Imports System.Windows.Forms
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' The program as Sub Main starts it, driven by a test in the client's application domain (made
''' there by TradingServerTests.StandIn.InClientDomain): the shared steps of the screen tests.
''' </summary>
Public MustInherit Class ScreenProgram
    Inherits MarshalByRefObject

    Protected _main As PTFormMain

    ''' <summary>Starts the program in a new data folder, logged in, with its main window shown.</summary>
    Public Sub Start()
        config.PTConfiguration.DataFolder = Path.Combine(Path.GetTempPath(), "pt-" & [GetType]().DeclaringType.Name & "-" & Guid.NewGuid().ToString("N"))
        Launch()
    End Sub

    ''' <summary>Loads the settings, strings and workspace, logs in as trader and shows the main window once the accounts came.</summary>
    Protected Sub Launch()
        ProTrader.Main.Main.config = config.PTConfiguration.Load()
        ProTrader.Main.Main.Strings = New Strings.PTStrings(config.PTConfiguration.SettingsFolder, "en")
        ProTrader.Main.Main.workspace = workspace.PTWorkspace.Load(ProTrader.Main.Main.config.userWorkspaceFile, ProTrader.Main.Main.config.defaultStylesFile)
        ProTrader.Main.Main.ptApplication = New Base.PTApplication
        ProTrader.Main.Main.ptApplication.Login("trader", "trader1")
        WaitFor(Function() ProTrader.Main.Main.ptApplication.CurrentAccountList.Count > 0)
        _main = New PTFormMain
        ProTrader.Main.Main.mainForm = _main
        _main.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Closes the main window, which saves the workspace, then the windows left, as the program's end does.</summary>
    Public Sub [Stop]()
        _main.Close()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            form.Close()
        Next
        ProTrader.Main.Main.ptApplication.Logoff()
    End Sub

    ''' <summary>Clicks the item of the main window's menu that has the text of the key.</summary>
    Protected Sub ClickMenu(ByVal key As String)
        Dim text As String = ProTrader.Main.Main.Strings.GetValue(key)
        Dim item As ToolStripMenuItem = _main.MainFormMenuStrip.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.OfType(Of ToolStripMenuItem)()).First(Function(i) i.Text = text)
        Assert.True(item.Enabled, key)
        item.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks the tool strip's button of that text and returns the screen it opened.</summary>
    Protected Shared Function Open(Of T As Control)(ByVal strip As ToolStrip, ByVal text As String) As T
        strip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text).PerformClick()
        Application.DoEvents()
        Return Find(Of T)()
    End Function

    ''' <summary>The newest control of the type in the program's windows (each opens floating).</summary>
    Protected Shared Function Find(Of T As Control)() As T
        Return All().OfType(Of T)().LastOrDefault()
    End Function

    ''' <summary>The program's windows and every control in them.</summary>
    Protected Shared Function All() As IEnumerable(Of Control)
        Return Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) New Control() {f}.Concat(All(f)))
    End Function

    Protected Shared Function All(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) New Control() {c}.Concat(All(c)))
    End Function

    ''' <summary>Handles the window messages until the condition holds or 30 seconds passed; whether it holds.</summary>
    Protected Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim until As Date = Date.UtcNow.AddSeconds(30)
        Do Until condition() OrElse Date.UtcNow > until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return condition()
    End Function

    ''' <summary>The cells of the row, empty where a cell is, between spaces.</summary>
    Protected Shared Function Cells(ByVal row As PTGridRow, ByVal ParamArray columns As String()) As String
        Return String.Join(" ", columns.Select(Function(c) Convert.ToString(DirectCast(row(c), PTGridCell).Value, Globalization.CultureInfo.InvariantCulture)))
    End Function

    Protected Shared Function Rows(ByVal view As PTGridDEBandedGridViewBase) As PTGridTable
        Return view.DataQueryRows("")
    End Function
End Class
