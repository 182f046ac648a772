Namespace Main

    ''' <summary>The program's shared state: configuration, texts and workspace.</summary>
    Partial Public Module Main

        Public config As config.PTConfiguration
        ''' <summary>Nothing until the texts are loaded; PTForm takes that for design time.</summary>
        Public Strings As Strings.PTStrings
        Public workspace As workspace.PTWorkspace

    End Module

End Namespace
