' Holds only an audio file name and a play flag for price alerts. Initialize has no defaults to
' fill, so Reset on its own sets the file to an empty string and turns playback off.
Imports System.Xml.Serialization

Namespace workspace

Public Class PTPriceAlertStyle

    Implements IPTStyle
    Public audioFile As String
    Public playAudio As Boolean

    ''' <summary>
    ''' Initialize.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize

    End Sub

    ''' <summary>
    ''' Reset.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset

        Initialize()
        Me.audioFile = ""
        Me.playAudio = False

    End Sub

End Class

End Namespace
