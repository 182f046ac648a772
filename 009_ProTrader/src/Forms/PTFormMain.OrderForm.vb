Imports System.Runtime.CompilerServices

Namespace Forms

    ''' <summary>
    ''' Placeholder until the order ticket (PTFormOrder, branch accounts) is in the build: the main
    ''' window's own GetOrderForm then takes its place, and this file goes.
    ''' </summary>
    Friend Module PTFormMainOrderForm

        <Extension>
        Friend Function GetOrderForm(ByVal main As PTFormMain) As Base.IOrderForm
            Throw New NotSupportedException("The order ticket is not in this build yet.")
        End Function

    End Module

End Namespace
