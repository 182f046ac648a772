' Defines analytics hit records that are serialized through data contracts under short field
' names. An abstract base holds client, screen, user and timing context, and two subclasses add
' event fields or exception details. Each record is filled either from the live trader object,
' which also reads login-dependent values and server time, or from a GenericDataStruct snapshot.
' ResetPostLogin refreshes the login-dependent fields and can correct a locally stamped time once
' server time can be read.
Imports BridgeTraderInterfaces
Imports System.Runtime.Serialization
Imports System.Windows.Forms


<DataContract>
Public MustInherit Class CFXBStat

    <DataMember(Name:="ua")>
    Public UserAgent As String
    ''' <summary>
    ''' Date.MinValue marks the time as not yet stamped; setPostLoginItems checks it to choose
    ''' between a first stamp and a later correction.
    ''' </summary>
    <DataMember(Name:="dt")>
    Public EventDate As Date = Date.MinValue
    <DataMember(Name:="appname")>
    Public AppName As String
    <DataMember(Name:="sr")>
    Public ScreenRes As String
    <DataMember(Name:="sd")>
    Public ColorDepth As String
    <DataMember(Name:="cid")>
    Public ClientID As String
    <DataMember(Name:="uid")>
    Public UserID As String
    <DataMember(Name:="ul")>
    Public Locale As String
    <DataMember(Name:="av")>
    Public AppVersion As String
    <DataMember(Name:="dh")>
    Public Domain As String
    <DataMember(Name:="cd")>
    Public ScreenName As String
    <DataMember(Name:="accttype")>
    Public AccountType As String
    ''' <summary>
    ''' True while EventDate holds a local UTC stamp still awaiting its one-time shift to server
    ''' time.
    ''' </summary>
    Private fDateIsSet As Boolean
    ''' <summary>
    ''' The trader must be a CBridgeTrader, because these casts throw InvalidCastException for any
    ''' other implementation; screen size and colour depth come from the primary monitor.
    ''' </summary>
    Public Sub New(ByRef s As IBridgeTrader, ByVal ScreenName As String)
        UserAgent = DirectCast(s, CBridgeTrader).GetUserAgent()
        ScreenRes = SystemInformation.PrimaryMonitorSize.Width & cSeperatorX & SystemInformation.PrimaryMonitorSize.Height
        ColorDepth = Screen.PrimaryScreen.BitsPerPixel.ToString() & Nothing
        ClientID = DirectCast(s, CBridgeTrader).ClientID
        AppVersion = DirectCast(s, CBridgeTrader).ExeVersion.ToString()
        Me.ScreenName = ScreenName
        setPostLoginItems(s)
    End Sub

    ''' <summary>
    ''' Copies a stored snapshot, EventDate included, and never calls setPostLoginItems, so
    ''' fDateIsSet stays False and a later ResetPostLogin shifts the copied time only if it was
    ''' Date.MinValue.
    ''' </summary>
    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, ByVal ScreenName As String)
        AppName = s.appName
        UserAgent = s.UserAgent
        ScreenRes = s.screenRes
        ColorDepth = s.colorDepth
        ClientID = s.clientID
        EventDate = s.eventDateSet
        AppVersion = s.appVersion
        UserID = s.userID
        Locale = s.locale
        AccountType = s.accountType
        Domain = s.domain
        Me.ScreenName = ScreenName
    End Sub

    ''' <summary>
    ''' Returns True only when server time was read and AppName is non-empty; the other fields are
    ''' refreshed either way. If AppName is Nothing, its Length check throws inside the Try and the
    ''' server time just read is discarded as unreadable.
    ''' </summary>
    Private Function setPostLoginItems(ByRef s As IBridgeTrader) As Boolean
        Dim actOffset As Double
        Dim gOffset As Date
        setPostLoginItems = False
        AppName = DirectCast(s, CBridgeTrader).AppName
        Try
            gOffset = s.ServerDateTime()
            ' This is positive when the server time is later than local UTC.
            Dim serverOffset As TimeSpan = gOffset.Subtract(Date.UtcNow)
            actOffset = serverOffset.TotalMilliseconds
            If AppName.Length > 0 Then setPostLoginItems = True
        Catch ex As Exception
            gOffset = Date.MinValue
        End Try
        ' The first call stamps server time. If the server cannot be read, it stamps local UTC and
        ' sets fDateIsSet. A later call shifts that local stamp once by server minus local time:
        ' server 12:00:05 against local 12:00:00 gives 5000 ms, so the stamp moves 5 s later. If
        ' ServerDateTime throws on that call, the stamp and the flag are kept for a later call.
        If Date.Compare(EventDate, Date.MinValue) = 0 Then
            If Date.Compare(gOffset, Date.MinValue) > 0 Then
                EventDate = gOffset
            Else
                EventDate = Date.UtcNow
                fDateIsSet = True
            End If
        ElseIf fDateIsSet AndAlso Date.Compare(gOffset, Date.MinValue) > 0 Then
            EventDate = EventDate.AddMilliseconds(actOffset)
            fDateIsSet = False
        End If
        UserID = s.UserID
        ' Language and country are joined with no separator.
        Locale = s.CurrentLocale.Language & "" & s.CurrentLocale.Country
        Domain = s.SiteURL
        If s.IsDemo Then
            AccountType = ""
        Else
            AccountType = ""
        End If
        ' Person types not listed add no prefix, and the level is appended afterwards, so an
        ' Advisor at level 2 gives adv2 and an unlisted type at level 3 gives 3.
        Select Case s.PersonType
            Case BridgeTraderPersonTypes.Advisor
                AccountType &= "adv"
            Case BridgeTraderPersonTypes.BridgeTraderAdmin
                AccountType &= "admin"
            Case BridgeTraderPersonTypes.CallCenterRep
                AccountType &= "rep"
            Case BridgeTraderPersonTypes.ForeignExchangeTraderCustomer
                AccountType &= "retail"
            Case BridgeTraderPersonTypes.MultiFirmRep
                AccountType &= "multi"
            Case BridgeTraderPersonTypes.ThirtyForexCustomer
                AccountType &= "t30"
        End Select
        AccountType &= "" & CStr(s.PersonLevel)
    End Function

    ''' <summary>
    ''' Re-runs the login-dependent setup on an existing record, so it picks up the current user,
    ''' locale, domain and account type.
    ''' </summary>
    Public Function ResetPostLogin(ByRef bt As IBridgeTrader) As Boolean
        Return setPostLoginItems(bt)
    End Function
End Class

<DataContract>
Public Class CFXBStatEvent
    Inherits CFXBStat

    <DataMember(Name:="ec")>
    Public Category As String
    <DataMember(Name:="ea")>
    Public Action As String
    <DataMember(Name:="el")>
    Public Label As String
    <DataMember(Name:="ev")>
    Public Value As Integer

    ''' <summary>
    ''' The base constructor runs first, so trader context and the time stamp are set before the
    ''' event fields.
    ''' </summary>
    Public Sub New(ByRef s As IBridgeTrader, ByVal ScreenName As String, ByVal Category As String, ByVal Action As String, ByVal Label As String, ByVal Value As Integer)
        MyBase.New(s, ScreenName)
        Me.Category = Category
        Me.Action = Action
        Me.Label = Label
        Me.Value = Value
    End Sub

    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, ByVal ScreenName As String, ByVal Category As String, ByVal Action As String, ByVal Label As String, ByVal Value As Integer)
        MyBase.New(s, ScreenName)
        Me.Category = Category
        Me.Action = Action
        Me.Label = Label
        Me.Value = Value
    End Sub
End Class

<DataContract>
Public Class CFXBStatException
    Inherits CFXBStat

    <DataMember(Name:="ex")>
    Public [Exception] As String
    <DataMember(Name:="fatal")>
    Public IsFatal As Boolean

    Public Sub New(ByRef s As IBridgeTrader, ByVal ScreenName As String, ByVal [Exception] As String, ByVal IsFatal As Boolean)
        MyBase.New(s, ScreenName)
        Me.Exception = [Exception]
        Me.IsFatal = IsFatal
    End Sub

    ''' <summary>
    ''' Snapshot variant: it takes the stored context and adds the exception text and fatal flag.
    ''' </summary>
    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, ByVal ScreenName As String, ByVal [Exception] As String, ByVal IsFatal As Boolean)
        MyBase.New(s, ScreenName)
        Me.Exception = [Exception]
        Me.IsFatal = IsFatal
    End Sub
End Class
