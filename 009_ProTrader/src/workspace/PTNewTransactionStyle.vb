' Holds the display settings for a newly shown transaction: text colour, bold and italic flags,
' how long it stays shown, and an optional sound. Initialize treats a Nothing fontForeColor as the
' sign of a style that was never set up. Only in that case does it also set the bold, italic and
' display-period defaults. Reset always restores every setting, and GetFontStyle combines the two
' flags into one FontStyle.
Imports System.Xml.Serialization

Namespace workspace

Public Class PTNewTransactionStyle

    Implements IPTStyle
    Public fontForeColor As PTXmlColor
    ''' <summary>
    ''' Defaults to True even before Initialize runs; italic and playAudio start as False.
    ''' </summary>
    Public bold As Boolean = True
    Public italic As Boolean
    Public displayPeriodInSec As Integer
    Public audioFile As String
    Public playAudio As Boolean

    ''' <summary>
    ''' Initialize.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

        ' An instance that already has a colour keeps its other values, even a displayPeriodInSec
        ' of 0.
        If (fontForeColor Is Nothing) Then
            Me.fontForeColor = New PTXmlColor(Color.Blue)
            Me.bold = True
            Me.italic = False
            Me.displayPeriodInSec = 30
        End If

    End Sub

    ''' <summary>
    ''' Reset.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset

        Initialize()
        Me.fontForeColor.SetFrom(Color.Blue)
        Me.bold = True
        Me.italic = False
        Me.displayPeriodInSec = 30
        Me.audioFile = ""
        Me.playAudio = False

    End Sub

    ''' <summary>
    ''' GetFontStyle.
    ''' </summary>
    Public Function GetFontStyle() As FontStyle
        Dim fStyle As FontStyle

        ' Both flags set gives Bold Or Italic; neither gives Regular.
        If Me.bold And Me.italic Then
            fStyle = FontStyle.Bold Or FontStyle.Italic
        ElseIf Me.bold Then
            fStyle = FontStyle.Bold
        ElseIf Me.italic Then
            fStyle = FontStyle.Italic
        Else
            fStyle = FontStyle.Regular
        End If

        Return fStyle
    End Function

End Class

End Namespace
