''' <summary>
''' Stands in for the code's hidden-string lookups, which no file holds; the code calls them as
''' [Module].t(Of String)(n) or just t(Of String)(n), and PXlcZ("hex") and its siblings. Each
''' returns a placeholder made of its own name and its argument: t(Of String)(3583909470UI) gives
''' "t3583909470", PXlcZ("0F7C7950") gives "PXlcZ0F7C7950". Nothing is decoded. The stand-in
''' server uses the same module, so both ends name things alike.
''' </summary>
Public Module [Module]

    Public Function t(Of TResult)(id As UInteger) As TResult
        Return Placeholder(Of TResult)("t", id)
    End Function

    Public Function u(Of TResult)(id As UInteger) As TResult
        Return Placeholder(Of TResult)("u", id)
    End Function

    Public Function v(Of TResult)(id As UInteger) As TResult
        Return Placeholder(Of TResult)("v", id)
    End Function

    Public Function w(Of TResult)(id As UInteger) As TResult
        Return Placeholder(Of TResult)("w", id)
    End Function

    Public Function x(Of TResult)(id As UInteger) As TResult
        Return Placeholder(Of TResult)("x", id)
    End Function

    Private Function Placeholder(Of TResult)(name As String, id As UInteger) As TResult
        Return DirectCast(CObj(name & id.ToString(Globalization.CultureInfo.InvariantCulture)), TResult)
    End Function

    Public Function PXlcZ(hex As String) As String
        Return "PXlcZ" & hex
    End Function

    Public Function YNlcZ(hex As String) As String
        Return "YNlcZ" & hex
    End Function

    Public Function ZvlcZ(hex As String) As String
        Return "ZvlcZ" & hex
    End Function

    Public Function qjlcZ(hex As String) As String
        Return "qjlcZ" & hex
    End Function

End Module
