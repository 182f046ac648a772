Namespace workspace

    ''' <summary>The office and person an account selector shows; equal when both are.</summary>
    Public Class PTXmlAccount

        Public office As String
        Public person As String

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As PTXmlAccount = TryCast(obj, PTXmlAccount)
            Return other IsNot Nothing AndAlso office = other.office AndAlso person = other.person
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(person, "").GetHashCode()
        End Function

    End Class

End Namespace
