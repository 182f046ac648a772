Namespace Base

    ''' <summary>The price alerts of the application.</summary>
    Partial Public Class PTApplication

        Private mPriceAlertMger As PTPriceAlertManager

        ''' <summary>Watches the workspace's price alerts against the prices announced here.</summary>
        Public ReadOnly Property priceAlertMger As PTPriceAlertManager
            Get
                If mPriceAlertMger Is Nothing Then mPriceAlertMger = New PTPriceAlertManager(Me)
                Return mPriceAlertMger
            End Get
        End Property

    End Class

End Namespace
