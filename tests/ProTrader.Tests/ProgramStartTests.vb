Imports System.IO
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' The start under Mono, where the screens that hold WPF controls (PTFormNew, PTFormOrderView)
''' cannot load: reading the workspace must leave the program's own My.Application usable.
''' </summary>
Public Class ProgramStartTests

    <Fact>
    Public Sub AfterTheWorkspaceIsReadTheProgramStillGivesItsName()
        If ProTrader.Main.Main.config Is Nothing Then ProTrader.Main.Main.config = New ProTrader.config.PTConfiguration()
        PTWorkspace.Load(Nothing, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings", "PTWorkspace.xml"))
        Assert.False(String.IsNullOrEmpty(New ProTrader.Base.PTApplication().ApplicationName))
    End Sub

End Class
