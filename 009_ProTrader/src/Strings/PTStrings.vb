Imports System.IO
Imports System.Text.RegularExpressions

Namespace Strings

    ''' <summary>
    ''' The program's texts by key, read from the plain data files strings.&lt;language&gt;.txt
    ''' (one "key=text" a line; lines starting with # are comments). A language's file may leave
    ''' keys out: they keep their English text.
    ''' </summary>
    Public Class PTStrings

        Public Const DefaultLanguage As String = "en"

        Private ReadOnly mFolder As String
        Private mTexts As Dictionary(Of String, String)
        Private mLanguage As String

        Public Sub New(ByVal folder As String, ByVal language As String)
            mFolder = folder
            SetLanguage(language)
        End Sub

        Public ReadOnly Property language As String
            Get
                Return mLanguage
            End Get
        End Property

        ''' <summary>Loads the texts of another language; a language without a file keeps English.</summary>
        Public Sub SetLanguage(ByVal language As String)
            Dim texts As New Dictionary(Of String, String)(StringComparer.Ordinal)
            ReadFile(DefaultLanguage, texts)
            If Not String.IsNullOrEmpty(language) AndAlso language <> DefaultLanguage Then ReadFile(language, texts)
            mTexts = texts
            mLanguage = If(String.IsNullOrEmpty(language), DefaultLanguage, language)
        End Sub

        Private Sub ReadFile(ByVal language As String, ByVal texts As Dictionary(Of String, String))
            Dim file As String = Path.Combine(mFolder, "strings." & language & ".txt")
            If Not IO.File.Exists(file) Then Return
            For Each line As String In IO.File.ReadAllLines(file)
                Dim split As Integer = line.IndexOf("="c)
                If split > 0 AndAlso Not line.StartsWith("#") Then texts(line.Substring(0, split).Trim()) = line.Substring(split + 1)
            Next
        End Sub

        ''' <summary>The key itself stands for a text that is missing, or nothing when markMissing is False.</summary>
        Public Function GetValue(ByVal key As String, Optional ByVal markMissing As Boolean = True) As String
            Return GetValueWithDefault(key, If(markMissing, key, String.Empty))
        End Function

        Public Function GetValueWithDefault(ByVal key As String, ByVal defaultValue As String) As String
            Dim text As String = Nothing
            If key IsNot Nothing AndAlso mTexts.TryGetValue(key, text) Then Return text
            Return defaultValue
        End Function

        ''' <summary>The text is a composite format; {0}, {1}... take the parameters.</summary>
        Public Function GetValueWithParms(ByVal key As String, ByVal parms As Object()) As String
            Return String.Format(GetValue(key), parms)
        End Function

        Public Function AboutTitle(ByVal applicationName As String) As String
            Return GetValueWithParms("title.about", New Object() {applicationName})
        End Function

        ''' <summary>Marks a key inside a text, to be replaced by its text when shown (DetokenizeValue).</summary>
        Public Shared Function TokenizeResource(ByVal key As String) As String
            Return "[[" & key & "]]"
        End Function

        Public Function DetokenizeValue(ByVal value As String) As String
            If value Is Nothing Then Return Nothing
            Return Regex.Replace(value, "\[\[(.+?)\]\]", Function(m As Match) GetValue(m.Groups(1).Value))
        End Function

    End Class

End Namespace
