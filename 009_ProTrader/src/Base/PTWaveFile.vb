Namespace Base

    ''' <summary>Plays a wave file once, through the framework's sound player.</summary>
    Public Class PTWaveFile

        ''' <summary>The file Play plays when it is given none.</summary>
        Public fileName As String

        Private mPlayer As System.Media.SoundPlayer

        ''' <summary>Plays the file (or fileName), stopping what was playing; no file plays nothing.</summary>
        Public Sub Play(Optional ByVal file As String = Nothing)
            StopLoop()
            If String.IsNullOrEmpty(file) Then file = fileName
            If String.IsNullOrEmpty(file) Then Return
            mPlayer = New System.Media.SoundPlayer(file)
            mPlayer.Play()
        End Sub

        Public Sub StopLoop()
            If mPlayer IsNot Nothing Then mPlayer.Stop()
        End Sub

    End Class

End Namespace
