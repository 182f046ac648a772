Imports System.Globalization
Imports EvtaTro.Tools.Common.Services.Language

Namespace Strings

    ''' <summary>The program's texts and language as the FX tools ask for them.</summary>
    Public Class PTLanguageService
        Implements ILanguageService

        Public Event CultureChanged As EventHandler Implements ILanguageService.CultureChanged

        Public ReadOnly Property CurrentCulture As CultureInfo Implements ILanguageService.CurrentCulture
            Get
                Return CultureInfo.CreateSpecificCulture(Main.Main.Strings.language)
            End Get
        End Property

        Public Function GetString(ByVal key As String) As String Implements ILanguageService.GetString
            Return Main.Main.Strings.GetValue(key)
        End Function

        ''' <summary>The tools' own resources follow the program's language.</summary>
        Public Sub ApplyCulture() Implements ILanguageService.ApplyCulture
            Threading.Thread.CurrentThread.CurrentUICulture = CurrentCulture
        End Sub

        Public Sub ChangeCulture(ByVal cultureName As String) Implements ILanguageService.ChangeCulture
            If Main.Main.Strings.language <> cultureName Then Main.Main.Strings.SetLanguage(cultureName)
            RaiseEvent CultureChanged(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
