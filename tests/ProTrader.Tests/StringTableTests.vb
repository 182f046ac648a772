Imports System.IO
Imports ProTrader.Strings
Imports Xunit

''' <summary>The texts come from the shipped table by key and follow a switch of language.</summary>
Public Class StringTableTests

    <Fact>
    Public Sub GivesTheTextOfAKeyAndFollowsALanguageSwitch()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pt-strings-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings", "strings.en.txt"), Path.Combine(folder, "strings.en.txt"))
        File.WriteAllLines(Path.Combine(folder, "strings.fr.txt"), {"# test", "button.cancel=Annuler", "title.about=A propos de {0}"})
        Dim texts As New PTStrings(folder, "en")

        Assert.Equal("OK", texts.GetValue("button.ok"))
        Assert.Equal("Cancel", texts.GetValue("button.cancel"))
        Assert.Equal("About ProTrader", texts.AboutTitle("ProTrader"))
        Assert.Equal("{0} Total", texts.DetokenizeValue("{0} " & PTStrings.TokenizeResource("col.total")))
        Assert.Equal("no.such.key", texts.GetValue("no.such.key"))
        Assert.Equal("", texts.GetValue("no.such.key", False))
        Assert.Equal("raw", texts.GetValueWithDefault("no.such.key", "raw"))

        texts.SetLanguage("fr")

        Assert.Equal("fr", texts.language)
        Assert.Equal("Annuler", texts.GetValue("button.cancel"))
        Assert.Equal("A propos de ProTrader", texts.AboutTitle("ProTrader"))
        Assert.Equal("OK", texts.GetValue("button.ok"))
    End Sub

End Class
