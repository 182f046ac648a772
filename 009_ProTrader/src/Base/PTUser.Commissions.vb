Imports BridgeTraderInterfaces

Namespace Base

    Partial Public Class PTUser

        Partial Public Class PTDefaultCommissions

            ''' <summary>
            ''' The commissions of an account, from the trading server's configuration of the
            ''' account's person (category COMMISSION, one tag a rate, such as CASH_OPEN_BUY).
            ''' A rate the server does not set stays at 0.
            ''' </summary>
            Public Sub SetFrom(ByVal account As IBTAccount)
                Dim person As Integer = CInt(account.AccountNumber)
                Dim configuration = CType(Main.Main.ptApplication.BTRemotingClient, BridgeTrader.BridgeTraderLink.BTRemotingClient).Configuration()
                Dim rate = Function(tag As String) Utilities.Conversion.StrToDouble(configuration.GetConfigurationString(person, "", "COMMISSION", tag, "0"))
                cashOpenBuy = rate("CASH_OPEN_BUY")
                cashOpenSell = rate("CASH_OPEN_SELL")
                cashCloseBuy = rate("CASH_CLOSE_BUY")
                cashCloseSell = rate("CASH_CLOSE_SELL")
                optionOpenBuy = rate("OPTION_OPEN_BUY")
                optionOpenSell = rate("OPTION_OPEN_SELL")
                optionCloseBuy = rate("OPTION_CLOSE_BUY")
                optionCloseSell = rate("OPTION_CLOSE_SELL")
                optionKnockout = rate("OPTION_KNOCKOUT")
            End Sub

        End Class

    End Class

End Namespace
