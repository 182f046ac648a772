Namespace FxBPricesInterfaces

    ''' <summary>
    ''' A domestic and a foreign interest rate.
    ''' </summary>
    Public Class IRValues
        Public Domestic As Double
        Public Foreign As Double

        Public Sub New(domestic As Double, foreign As Double)
            Me.Domestic = domestic
            Me.Foreign = foreign
        End Sub
    End Class

    ''' <summary>
    ''' The rates an option is priced with.
    ''' </summary>
    Public Class InterestRates
        Public Domestic As Double
        Public Foreign As Double

        Public Sub New(rates As IRValues)
            Domestic = rates.Domestic
            Foreign = rates.Foreign
        End Sub

        ''' <summary>
        ''' Rates interpolated between two expiries; the bracketing rates are not kept, nothing reads them.
        ''' </summary>
        Public Sub New(rates As IRValues, lower As IRValues, upper As IRValues)
            Me.New(rates)
        End Sub
    End Class

    ''' <summary>
    ''' One message the trading server pushes to a client; several values may be joined in strData.
    ''' </summary>
    <Serializable>
    Public Class fxbServerEventItem
        Public eventType As fxbEventType
        Public strData As String
    End Class

End Namespace
