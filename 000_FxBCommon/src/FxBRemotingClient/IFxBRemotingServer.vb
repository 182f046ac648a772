Namespace FxBRemotingClient

    ''' <summary>
    ''' What every server that FxBRemotingClient connects to offers: its clock. The client reads it
    ''' to check a connection and for DateTime.
    ''' </summary>
    Public Interface IFxBRemotingServer
        Function ServerDateTime() As Date
    End Interface

End Namespace
