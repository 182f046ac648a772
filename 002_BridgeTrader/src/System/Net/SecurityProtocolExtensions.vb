' Exposes the TLS 1.1 and 1.2 enum members as module constants inside the System.Net and
' System.Security.Authentication namespaces.
Namespace System.Net

    Public Module SecurityProtocolTypeExtensions

        Public Const Tls11 As SecurityProtocolType = SecurityProtocolType.Tls11
        Public Const Tls12 As SecurityProtocolType = SecurityProtocolType.Tls12

    End Module

End Namespace

Namespace System.Security.Authentication

    Public Module SslProtocolsExtensions

        Public Const Tls11 As SslProtocols = SslProtocols.Tls11
        Public Const Tls12 As SslProtocols = SslProtocols.Tls12

    End Module

End Namespace
