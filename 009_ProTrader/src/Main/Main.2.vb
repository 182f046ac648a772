Namespace Main

    Partial Public Module Main

        Public ptApplication As Base.PTApplication
        Public mainForm As Forms.PTFormMain

    End Module

End Namespace
