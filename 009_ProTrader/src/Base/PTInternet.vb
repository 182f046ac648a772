Namespace Base

    ''' <summary>
    ''' Announces the start and end of the program's web requests, so the status bar can show the
    ''' traffic, and makes request URLs unique so that no cache answers them.
    ''' </summary>
    Public NotInheritable Class PTInternet

        Public Enum PTTraffic
            none
            downloading
            uploading
            uploadingDownloading
        End Enum

        Public Shared Event OnBeforeGetURL()
        Public Shared Event OnAfterGetURL()

        Public Shared Function GetUniqueURL(ByVal url As String) As String
            Return url & If(url.Contains("?"), "&", "?") & "ptuid=" & Guid.NewGuid().ToString("N")
        End Function

        Public Shared Sub RaiseOnBeforeGetURL()
            RaiseEvent OnBeforeGetURL()
        End Sub

        Public Shared Sub RaiseOnAfterGetURL()
            RaiseEvent OnAfterGetURL()
        End Sub

    End Class

End Namespace
