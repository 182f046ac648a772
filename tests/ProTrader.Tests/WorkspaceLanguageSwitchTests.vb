Imports System.IO
Imports ProTrader.config
Imports ProTrader.Strings
Imports ProTrader.workspace
Imports Xunit

''' <summary>Applying the styles after the language was changed in the configuration switches the texts and announces it.</summary>
Public Class WorkspaceLanguageSwitchTests

    <Fact>
    Public Sub ApplyStylesSwitchesTheTextsToTheConfiguredLanguage()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pt-lang-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, "strings.en.txt"), {"button.cancel=Cancel"})
        File.WriteAllLines(Path.Combine(folder, "strings.fr.txt"), {"button.cancel=Annuler"})
        ProTrader.Main.Main.Strings = New PTStrings(folder, "en")
        ProTrader.Main.Main.config = New PTConfiguration()
        Dim workspace As PTWorkspace = PTWorkspace.Load(Nothing, Nothing)
        Dim events As New List(Of String)
        AddHandler workspace.OnLanguageUpdate, Sub() events.Add("language:" & ProTrader.Main.Main.Strings.GetValue("button.cancel"))
        AddHandler workspace.OnStyleChange, Sub() events.Add("style")

        workspace.ApplyStyles()
        ProTrader.Main.Main.config.parameters.language = "fr"
        workspace.ApplyStyles()

        Assert.Equal({"style", "language:Annuler", "style"}, events)
    End Sub

End Class
