Imports BridgeTraderInterfaces

Namespace Base

    ''' <summary>
    ''' The user logged in and what the trading server lets them do; the log-in fills it and sets
    ''' currentUser. Every permission is off until the log-in grants it.
    ''' </summary>
    Partial Public Class PTUser

        Public Shared currentUser As PTUser

        Public ID As String
        Public traderType As BridgeTraderTraderTypes
        Public isCustomer As Boolean
        Public isOffice As Boolean
        Public isOfficeEmployee As Boolean
        Public isAdmin As Boolean
        Public isAdminEmployee As Boolean
        Public isDealer As Boolean
        Public AllowCashTrading As Boolean
        Public AllowOptionTrading As Boolean
        ''' <summary>The commissions of the user's own orders.</summary>
        Public defaultCommission As New PTDefaultCommissions

        ''' <summary>Commission rates by kind of order: cash or option, opening or closing, buy or sell.</summary>
        Partial Public Class PTDefaultCommissions
            Public cashOpenBuy As Double
            Public cashOpenSell As Double
            Public cashCloseBuy As Double
            Public cashCloseSell As Double
            Public optionOpenBuy As Double
            Public optionOpenSell As Double
            Public optionCloseBuy As Double
            Public optionCloseSell As Double
            Public optionKnockout As Double
        End Class

    End Class

End Namespace
