Imports System.Xml.Serialization
Imports FxBPricesInterfaces

Namespace Base

    ''' <summary>
    ''' A price the user waits for: to buy at (the offer) or sell at (the bid) of a cash product, or
    ''' of a call or put at a strike and expiry. It is reached when that price crosses the level
    ''' from where it stood when the alert was made (a buy alert made above its level waits for the
    ''' offer to fall to it). Kept in the workspace (PTWorkspace.priceAlerts).
    ''' </summary>
    Public Class PTPriceAlert

        ''' <summary>Raised by Changed, once the alert's values are all written.</summary>
        Public Event OnChange()

        Public alertID As String = Guid.NewGuid().ToString()
        Public dateCreated As Date = Date.Now
        Public productShortName As String = ""
        Public productLongName As String = ""
        Public isCash As Boolean = True
        Public isBuy As Boolean = True
        Public isPut As Boolean
        Public strike As Double
        Public expiry As Date
        Public price As Double
        Public askWhenCreated As Double
        Public bidWhenCreated As Double
        ''' <summary>Set once the alert has been announced; it is not announced again until Reset.</summary>
        Public popupShown As Boolean

        <XmlIgnore>
        Public ReadOnly Property isOption As Boolean
            Get
                Return Not isCash
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property isCall As Boolean
            Get
                Return Not isPut
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property isSell As Boolean
            Get
                Return Not isBuy
            End Get
        End Property

        ''' <summary>Clears the alert's values (its id stays), so that it is written anew and may be announced again.</summary>
        Public Sub Reset()
            dateCreated = Date.Now
            productShortName = ""
            productLongName = ""
            isCash = True
            isBuy = True
            isPut = False
            strike = 0
            expiry = Nothing
            price = 0
            askWhenCreated = 0
            bidWhenCreated = 0
            popupShown = False
        End Sub

        Public Sub Changed()
            RaiseEvent OnChange()
        End Sub

        ''' <summary>
        ''' Whether the price watched (the offer of a buy alert, the bid of a sell alert) has
        ''' reached the level: crossed it from the side the price was on when the alert was made;
        ''' without that price, an offer at or below the level, a bid at or above it.
        ''' </summary>
        Public Function IsReached(ByVal current As Double) As Boolean
            If current <= 0 Then Return False
            Dim created As Double = If(isBuy, askWhenCreated, bidWhenCreated)
            Dim fromAbove As Boolean = If(created > 0, created > price, isBuy)
            Return If(fromAbove, current <= price, current >= price)
        End Function

    End Class

    ''' <summary>
    ''' Watches the price alerts it is given (Update) against the prices that PTApplication
    ''' announces and raises OnPriceAlert, once, for each alert whose price is reached; the
    ''' program shows it with PTFormAlertNotification. Option prices are the quotes of the
    ''' alert's strike and expiry (PTOptionQuoteRow). The event comes on the thread of the price.
    ''' </summary>
    Public Class PTPriceAlertManager

        Public Event OnPriceAlert(ByVal alert As PTPriceAlert)

        Private ReadOnly mApplication As PTApplication
        Private mAlerts As New List(Of PTPriceAlert)

        Public Sub New(ByVal application As PTApplication)
            mApplication = application
            AddHandler application.OnApplicationUpdatePrice, AddressOf Check
        End Sub

        ''' <summary>The alerts to watch from now on.</summary>
        Public Sub Update(ByVal items As IEnumerable(Of PTPriceAlert))
            mAlerts = New List(Of PTPriceAlert)(items)
        End Sub

        ''' <summary>Checks the alerts on the symbol of the prices.</summary>
        Friend Sub Check(ByRef companyPrice As ICompanyPrices)
            Dim prices As IPrices = companyPrice.Prices
            If prices Is Nothing Then Return
            For Each alert As PTPriceAlert In mAlerts
                If alert.popupShown OrElse alert.productShortName <> prices.Symbol Then Continue For
                Dim current As Double
                If alert.isCash Then
                    current = prices.PriceData(If(alert.isBuy, PriceValueTypes.Ask, PriceValueTypes.Bid))
                Else
                    Dim row As New PTOptionQuoteRow(mApplication)
                    row.Initialize(alert.expiry.ToString(), companyPrice, Date.MinValue)
                    Dim ask, bid As Double
                    row.GetOptionValues(alert.strike, ask, bid, If(alert.isPut, fxbOptionType.Put, fxbOptionType.Call_))
                    current = If(alert.isBuy, ask, bid)
                End If
                If alert.IsReached(current) Then
                    alert.popupShown = True
                    RaiseEvent OnPriceAlert(alert)
                End If
            Next
        End Sub

    End Class

End Namespace
