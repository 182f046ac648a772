Namespace Base

    ''' <summary>The price alerts and the report catalogue of the application.</summary>
    Partial Public Class PTApplication

        Private mPriceAlertMger As PTPriceAlertManager
        Private mReportsInfo As PTReports

        ''' <summary>Watches the workspace's price alerts against the prices announced here.</summary>
        Public ReadOnly Property priceAlertMger As PTPriceAlertManager
            Get
                If mPriceAlertMger Is Nothing Then mPriceAlertMger = New PTPriceAlertManager(Me)
                Return mPriceAlertMger
            End Get
        End Property

        ''' <summary>The reports the trading server listed at the log-in.</summary>
        Public ReadOnly Property reportsInfo As PTReports
            Get
                If mReportsInfo Is Nothing OrElse mReportsInfo.bridgeTrader IsNot bridgeTrader Then mReportsInfo = New PTReports(bridgeTrader)
                Return mReportsInfo
            End Get
        End Property

    End Class

End Namespace
