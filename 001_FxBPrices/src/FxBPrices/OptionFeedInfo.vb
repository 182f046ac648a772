' Maps a numeric feed id to a fixed description of an FX price feed. The description covers its
' label, feed type, price format, a tenor list and a minimum calendar day count. The constructor
' splits an id above 10000 into a base id and a multiplier part, then picks the description for
' the base id from a fixed table. The properties expose that description, and Model turns the feed
' type and a price side into a model id. ResolveCalendarFraction chooses between a cached calendar
' day count and a passed-in value, depending on the feed's price format.
Namespace FxBPrices
    Public Class OptionFeedInfo
        Public Const BARRIER_FEEDID As Integer = 997
        Public Const AGGREGATE_FEEDID_BIDOFFER As Integer = 998
        Public Const AGGREGATE_FEEDID_MIDPOINT As Integer = 999
        ''' <summary>
        ''' Holds one feed's fixed description. It is created once per OptionFeedInfo and owned by
        ''' it, so MinCalendarDte changes made through the outer property affect only that instance.
        ''' </summary>
        Private Class FeedDetails
            Public Enum PriceFormat
                fractional
                whole
            End Enum

            Public ReadOnly FeedId As Integer
            Public ReadOnly LongLabel As String
            Public ReadOnly ShortLabel As String
            Public ReadOnly FeedType As FxBPricesInterfaces.FeedTypes
            Public ReadOnly Format As PriceFormat
            Public MinCalendarDte As Integer = 0
            ''' <summary>
            ''' Each instance gets its own array from this initializer. The Tenors property hands
            ''' out this array itself, so changes a caller makes to it show up in later reads.
            ''' </summary>
            Public ReadOnly Tenors2() As String = {"ON", "TN", "SPOT", "1W", "2W", "3W", "1M", "2M", "3M"}

            Public Sub New(ByVal baseID As Integer, ByVal name As String, ByVal type As FxBPricesInterfaces.FeedTypes, ByVal pips As PriceFormat, ByVal tenor As String)
                Me.New(baseID, name, type, pips, tenor, 0)
            End Sub

            ''' <summary>
            ''' The shorter constructor passes a minDte of 0 here, so feeds from the table start
            ''' with a minimum calendar day count of zero.
            ''' </summary>
            Public Sub New(ByVal baseID As Integer, ByVal name As String, ByVal type As FxBPricesInterfaces.FeedTypes, ByVal pips As PriceFormat, ByVal tenor As String, ByVal minDte As Integer)
                Me.FeedId = baseID
                Me.LongLabel = name
                Me.FeedType = type
                Me.Format = pips
                Me.ShortLabel = tenor
                Me.MinCalendarDte = minDte
            End Sub
        End Class

        Private feed As FeedDetails
        Public ReadOnly BaseID, DisplayID, BTLPFeedID, BTLP_lpID As Integer
        Public Shared ReadOnly BTLP_FEEDID_MULTIPLIER As Integer = 10000

        Public Sub New(ByVal id As Integer)
            Me.DisplayID = id
            ' An id of exactly 10000 takes the Else branch and then falls to Case Else. For 30005,
            ' BaseID is 5, BTLPFeedID is 30000 and BTLP_lpID is 3.
            If id > BTLP_FEEDID_MULTIPLIER Then
                Me.BaseID = id Mod BTLP_FEEDID_MULTIPLIER
                Me.BTLPFeedID = DisplayID - DisplayID Mod BTLP_FEEDID_MULTIPLIER
                Me.BTLP_lpID = CInt((DisplayID - DisplayID Mod BTLP_FEEDID_MULTIPLIER) / BTLP_FEEDID_MULTIPLIER)
            Else
                Me.BaseID = id
                Me.BTLPFeedID = 0
                Me.BTLP_lpID = 0
            End If
            ' Base ids 0 to 20 and 997 to 999 have entries, with some slots marked off and
            ' empty-labelled. Each spotInSpot or fwd entry is followed by an off slot, which is
            ' the id Model returns for the ask or dealable-bid side.
            Select Case Me.BaseID
                Case 0 : feed = New FeedDetails(BaseID, "EUR/USD", FxBPricesInterfaces.FeedTypes.spot, FeedDetails.PriceFormat.fractional, "1w")
                Case 1 : feed = New FeedDetails(BaseID, "USD/JPY", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "USD/JPY")
                Case 2 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 3 : feed = New FeedDetails(BaseID, "AUD/USD", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "AUD/USD")
                Case 4 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 5 : feed = New FeedDetails(BaseID, "GBP/USD", FxBPricesInterfaces.FeedTypes.spotInFwd, FeedDetails.PriceFormat.whole, "1w")
                Case 6 : feed = New FeedDetails(BaseID, "EUR/JPY", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "EUR/JPY")
                Case 7 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 8 : feed = New FeedDetails(BaseID, "EUR/GBP", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "EUR/GBP")
                Case 9 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 10 : feed = New FeedDetails(BaseID, "EUR/CHF", FxBPricesInterfaces.FeedTypes.swap, FeedDetails.PriceFormat.whole, "EUR/CHF")
                Case 11 : feed = New FeedDetails(BaseID, "USD/CAD", FxBPricesInterfaces.FeedTypes.fwd, FeedDetails.PriceFormat.whole, "USD/CAD")
                Case 12 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 13 : feed = New FeedDetails(BaseID, "USD/CHF", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "USD/CHF")
                Case 14 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 15 : feed = New FeedDetails(BaseID, "NZD/USD", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "NZD/USD")
                Case 16 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 17 : feed = New FeedDetails(BaseID, "USD/THB", FxBPricesInterfaces.FeedTypes.spotInSpot, FeedDetails.PriceFormat.whole, "USD/THB")
                Case 18 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case 19 : feed = New FeedDetails(BaseID, "EUR/USD-CLP", FxBPricesInterfaces.FeedTypes.fwd, FeedDetails.PriceFormat.whole, "EUR/USD-CLP")
                Case 20 : feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.whole, "")
                Case OptionFeedInfo.BARRIER_FEEDID : feed = New FeedDetails(BaseID, "BARR_RISK", FxBPricesInterfaces.FeedTypes.barrier, FeedDetails.PriceFormat.whole, "BARR_RISK")
                Case OptionFeedInfo.AGGREGATE_FEEDID_BIDOFFER : feed = New FeedDetails(BaseID, "AGGREGATE", FxBPricesInterfaces.FeedTypes.aggregate_spot, FeedDetails.PriceFormat.fractional, "AGGREGATE")
                Case OptionFeedInfo.AGGREGATE_FEEDID_MIDPOINT : feed = New FeedDetails(BaseID, "MID_AGGREGATE", FxBPricesInterfaces.FeedTypes.aggregate_mid, FeedDetails.PriceFormat.fractional, "MID_AGGREGATE")
                Case Else
                    ' An unknown id ends with BaseID -1 and an off, fractional description.
                    ' DisplayID still keeps the id that was passed in.
                    Me.BaseID = -1
                    feed = New FeedDetails(BaseID, "", FxBPricesInterfaces.FeedTypes.off, FeedDetails.PriceFormat.fractional, "")
            End Select
        End Sub

        Public ReadOnly Property Name() As String
            Get
                ' The label is used only when the id had no multiplier part. Otherwise the result
                ' is built from both ids, so 30005 gives "30005 v1.5".
                If Me.BaseID = Me.DisplayID Then Return feed.LongLabel
                Return String.Format("{0} v1.{1}", Me.DisplayID, Me.BaseID)
            End Get
        End Property

        Public ReadOnly Property Type() As FxBPricesInterfaces.FeedTypes
            Get
                Return feed.FeedType
            End Get
        End Property

        Public ReadOnly Property ShortName() As String
            Get
                ' When the id had a multiplier part, the fixed text "ToRemove" is returned instead
                ' of the short label.
                If Me.BaseID = Me.DisplayID Then Return feed.ShortLabel
                Return "ToRemove"
            End Get
        End Property

        Public ReadOnly Property Tenors() As String()
            Get
                Return feed.Tenors2
            End Get
        End Property

        Public Property MinCalendarDTE() As Integer
            Get
                Return feed.MinCalendarDte
            End Get
            Set(ByVal value As Integer)
                feed.MinCalendarDte = value
            End Set
        End Property

        Public ReadOnly Property IsAggregateFeed() As Boolean
            Get
                ' This is true only for base ids 998 and 999, the two table entries with aggregate
                ' types.
                Return Me.feed.FeedType = FxBPricesInterfaces.FeedTypes.aggregate_spot OrElse Me.feed.FeedType = FxBPricesInterfaces.FeedTypes.aggregate_mid
            End Get
        End Property

        Default Public ReadOnly Property Model(ByVal priceType As FxBPricesInterfaces.PriceValueTypes) As Integer
            Get
                ' Result holds BaseID so that feed types outside both branches, and any exception,
                ' still yield the base id.
                Dim result As Integer = Me.BaseID
                Try
                    If Me.Type = FxBPricesInterfaces.FeedTypes.spot Or Me.Type = FxBPricesInterfaces.FeedTypes.spotInFwd _
                    Or Me.Type = FxBPricesInterfaces.FeedTypes.swap Or Me.Type = FxBPricesInterfaces.FeedTypes.barrier Then
                        Return Me.BaseID
                    ElseIf Me.Type = FxBPricesInterfaces.FeedTypes.spotInSpot Or Me.Type = FxBPricesInterfaces.FeedTypes.fwd Then
                        If priceType = FxBPricesInterfaces.PriceValueTypes.side_ask Or priceType = FxBPricesInterfaces.PriceValueTypes.dealable_bid Then
                            Return Me.BaseID + 1
                        End If
                        Return Me.BaseID
                    Else
                        'no other feed types have a pricing model... do nothing.
                    End If
                Catch x As Exception
                    'do nothing
                End Try
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The dte cache is passed ByRef but only its calendar value is read. The answer depends
        ''' only on the feed's price format, that cached value and calendarDTE.
        ''' </summary>
        Friend Function ResolveCalendarFraction(ByRef dte As CFXCalendar.dteDayCache, ByVal calendarDTE As Double) As Double
            Dim r As Double = 0
            ' Whole-format feeds prefer the cached calendar count. Fractional feeds, including
            ' both aggregate entries and EUR/USD, always return calendarDTE unchanged.
            If Me.feed.Format <> FeedDetails.PriceFormat.fractional Then
                r = dte.calendar
                ' With a cached count of 3, calendarDTE 2.5 returns 3, while calendarDTE 0.4
                ' returns 0.4. A cached count of 0 always falls back to calendarDTE.
                If r = 0 Or calendarDTE < 1 Then
                    r = calendarDTE
                ElseIf r > 0 Then
                    'keep the calendar day count
                Else
                    ' This is reached only when the cached count is negative and calendarDTE is at
                    ' least 1. It returns a tiny positive value rather than a negative or zero
                    ' count.
                    r = 0.0000001
                End If
            Else
                r = calendarDTE
            End If
            Return r
        End Function
    End Class
End Namespace
