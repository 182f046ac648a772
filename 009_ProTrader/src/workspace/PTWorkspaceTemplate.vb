Namespace workspace

    ''' <summary>A workspace the user can start a new one from, as the configuration lists it.</summary>
    Public Class PTWorkspaceTemplate
        Public name As String
        Public isBlank As Boolean
        ''' <summary>May hold escapes such as \n, which the new-workspace screen turns into line breaks.</summary>
        Public Description As String
    End Class

End Namespace
