Namespace Base

    ''' <summary>
    ''' A dealer's switch of a liquidity provider's route: the trading site's updateroute page
    ''' turns it on or off and answers with the providers' list, which the trading link takes in
    ''' (its LP configuration event follows, so the providers' screen shows the change).
    ''' </summary>
    Public Class PTUpdateRoute

        Public Const UpdateRoutePage As String = "updateroute"

        Private ReadOnly mApplication As PTApplication

        Public Sub New(ByVal application As PTApplication)
            mApplication = application
        End Sub

        ''' <summary>Sends the route of the provider lpID dealer-enabled (1) or not (0).</summary>
        Public Sub GetQueryString(ByVal lpID As Integer, ByVal dealerEnabled As Integer)
            PTInternet.RaiseOnBeforeGetURL()
            Try
                Dim reply As String = mApplication.bridgeTrader.GetPage(UpdateRoutePage, "sessionid=" & mApplication.bridgeTrader.SessionID & "&lpid=" & lpID & "&enabled=" & dealerEnabled)
                mApplication.BTRemotingClient.LoadLiquidityProviders(reply)
            Finally
                PTInternet.RaiseOnAfterGetURL()
            End Try
        End Sub

    End Class

End Namespace
