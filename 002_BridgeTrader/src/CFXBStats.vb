' Collects usage statistics (session markers, screen and page views, timings, exceptions and
' events) into a lock-guarded list that is serialized as a data contract. A CFXBStats is built
' either around a live IBridgeTrader, from which each recorded stat takes its context, or around a
' GenericDataStruct snapshot of string values when no trader is given. Every Record method picks
' the matching stat constructor by checking whether the trader is Nothing. Batches leave through
' SerializeAndClear or CopyAndClear, which empty the list while holding the same lock that
' recording uses. The stat subclasses at the end each add their own data-contract fields on top of
' CFXBStat.
Imports System.Runtime.Serialization

Imports BridgeTraderInterfaces

<DataContract>
Public Class CFXBStats
    ''' <summary>
    ''' Only _stats is a DataMember, so the serialized form carries the stat list alone; the trader,
    ''' snapshot and ready flag are not part of the contract.
    ''' </summary>
    <DataMember(name:="stats")>
    Private _stats As List(Of CFXBStat)
    Private _bridgeTrader As IBridgeTrader
    ''' <summary>
    ''' False after the trader constructor and True after the snapshot constructor, then overwritten
    ''' by RefreshStatsPostLogin.
    ''' </summary>
    Private _readyToSend As Boolean
    Private _data As GenericDataStruct

    ''' <summary>
    ''' A trader-backed instance starts with a session-start stat followed by a heartbeat event, so
    ''' it already holds two stats; with a Nothing trader it starts empty.
    ''' </summary>
    Sub New(ByRef s As IBridgeTrader)
        _bridgeTrader = s
        _stats = New List(Of CFXBStat)
        _data = Nothing
        If _bridgeTrader IsNot Nothing Then
            RecordSession(New CFXBStatSession(_bridgeTrader, True))
            SendHeartbeat()
        End If
        _readyToSend = False
    End Sub
    ''' <summary>
    ''' Builds a snapshot instead of using a trader, so every stat recorded later takes its context
    ''' from _data. The arguments are passed in a different order because GenericDataStruct's
    ''' constructor lists t right after s; each value still lands in the field with its own letter.
    ''' </summary>
    Sub New(ByVal s As String, ByVal c As String, ByVal v As String, ByVal l As String, ByVal t As String, ByVal a As String, ByVal da As String, ds As DateTime, Screen_URL As String, Screen_Title As String, Clicked_URL As String)
        _stats = New List(Of CFXBStat)
        _data = Nothing
        _bridgeTrader = Nothing
        _readyToSend = True
        _data = New GenericDataStruct(s, t, c, v, l, a, da, ds, Screen_URL, Screen_Title, Clicked_URL)
    End Sub
    ''' <summary>
    ''' Copies the list so that clearing the original does not empty the copy, but both lists hold
    ''' the same stat objects; the trader and the ready flag stay at their defaults.
    ''' </summary>
    Private Sub New(ByRef s As CFXBStats)
        _stats = New List(Of CFXBStat)
        _data = Nothing
        _stats = New List(Of CFXBStat)(s._stats)
    End Sub
    ''' <summary>
    ''' Every Record method adds through here, under the same SyncRoot lock that StatCount, the
    ''' serialize methods and CopyAndClear take.
    ''' </summary>
    Private Sub RecordSession(s As CFXBStat)
        SyncLock CType(_stats, ICollection).SyncRoot
            _stats.Add(s)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Returns the live list itself rather than a copy, and takes no lock.
    ''' </summary>
    Public ReadOnly Property Stats As List(Of CFXBStat)
        Get
            Return _stats
        End Get
    End Property
    Public ReadOnly Property StatCount As Integer
        Get
            Dim i As Integer
            SyncLock CType(_stats, ICollection).SyncRoot
                i = _stats.Count
            End SyncLock
            Return i
        End Get
    End Property
    Public ReadOnly Property ReadyToSend As Boolean
        Get
            Return _readyToSend
        End Get
    End Property
    Sub RecordTiming(ScreenName As String, Category As String, Variable As String, Label As String, Time_ms As Integer)
        If _bridgeTrader IsNot Nothing Then
            RecordSession(New CFXBStatTiming(_bridgeTrader, ScreenName, Category, Variable, Label, Time_ms))
        Else
            RecordSession(New CFXBStatTiming(_data, ScreenName, Category, Variable, Label, Time_ms))
        End If
    End Sub
    Sub RecordException(ScreenName As String, ExMessage As String, Fatal As Boolean)
        If _bridgeTrader IsNot Nothing Then
            RecordSession(New CFXBStatException(_bridgeTrader, ScreenName, ExMessage, Fatal))
        Else
            RecordSession(New CFXBStatException(_data, ScreenName, ExMessage, Fatal))
        End If
    End Sub
    Sub RecordScreenView(ScreenName As String, Width As Integer, Height As Integer)
        If _bridgeTrader IsNot Nothing Then
            RecordSession(New CFXBStatScreenView(_bridgeTrader, ScreenName, Width, Height))
        Else
            RecordSession(New CFXBStatScreenView(_data, ScreenName, Width, Height))
        End If

    End Sub
    Sub RecordEvent(ScreenName As String, Category As String, Action As String, Label As String, Value As Integer)
        If _bridgeTrader IsNot Nothing Then
            RecordSession(New CFXBStatEvent(_bridgeTrader, ScreenName, Category, Action, Label, Value))
        Else
            RecordSession(New CFXBStatEvent(_data, ScreenName, Category, Action, Label, Value))
        End If
    End Sub

    Sub RecordPageView(locationPath As String, ScreenName As String)
        If _bridgeTrader IsNot Nothing Then
            RecordSession(New CFXBStatPageView(_bridgeTrader, locationPath, ScreenName))
        Else
            RecordSession(New CFXBStatPageView(_data, locationPath, ScreenName))
        End If
    End Sub
    ''' <summary>
    ''' Records an event with an empty screen name, the trader's AppName as category, action
    ''' "Heartbeat", label "app" and value 1; the CType cast throws unless the trader is a
    ''' CBridgeTrader.
    ''' </summary>
    Sub SendHeartbeat()
        RecordEvent("", CType(_bridgeTrader, CBridgeTrader).AppName, "Heartbeat", "app", 1)
    End Sub
    ''' <summary>
    ''' When sessionEnd is True, a session-end stat (isSessionStart False) is appended first, so it
    ''' goes into the returned string and is cleared with the rest. The append, the serialization
    ''' and the clear all run under one lock.
    ''' </summary>
    Function SerializeAndClear(sessionEnd As Boolean) As String
        SyncLock CType(_stats, ICollection).SyncRoot

            If sessionEnd Then
                If _bridgeTrader IsNot Nothing Then
                    _stats.Add(New CFXBStatSession(_bridgeTrader, False))
                Else
                    _stats.Add(New CFXBStatSession(_data, False))
                End If
            End If
            Return Serialize(True)
        End SyncLock
    End Function
    ''' <summary>
    ''' Copying and clearing under one lock means a concurrent RecordSession waits, and its stat
    ''' lands in the emptied list after the copy is taken.
    ''' </summary>
    Function CopyAndClear() As CFXBStats
        SyncLock CType(_stats, ICollection).SyncRoot
            Dim s As New CFXBStats(Me)
            _stats.Clear()
            Return s
        End SyncLock
    End Function
    ''' <summary>
    ''' Serializes under the lock but leaves the list intact.
    ''' </summary>
    Function Serialize() As String
        SyncLock CType(_stats, ICollection).SyncRoot
            Return Serialize(False)
        End SyncLock
    End Function

    ''' <summary>
    ''' Takes no lock itself because both callers already hold SyncRoot, and SyncLock is re-entrant
    ''' for the same thread. Clearing happens after serialization, so the returned string still
    ''' contains every cleared stat.
    ''' </summary>
    Private Function Serialize(c As Boolean) As String
        Dim s As String
        s = modBridgeTraderHelper.SerializeDataContract(Me, GetType(CFXBStats), modBridgeTraderHelper.GetStatKnownTypes(), True)
        If c Then
            _stats.Clear()
        End If
        Return s
    End Function

    ''' <summary>
    ''' Uses the same known-type list as Serialize, so the subclass types written there can be read
    ''' back; only the stat list is restored.
    ''' </summary>
    Public Shared Function Deserialize(str As String) As CFXBStats
        Return CType(modBridgeTraderHelper.DeserializeDataContract(str, GetType(CFXBStats), modBridgeTraderHelper.GetStatKnownTypes()), CFXBStats)
    End Function
    Public Sub RefreshStatsPostLogin()
        'AppName might be wrong if not known at instantiation so pick it up here
        SyncLock CType(_stats, ICollection).SyncRoot
            ' The flag is overwritten on every pass, so after the loop it holds only the last
            ' stat's result: results True then False leave it False. An empty list leaves it
            ' unchanged. Category is rewritten only on login events whose reset returned True.
            For Each s As CFXBStat In _stats
                _readyToSend = s.ResetPostLogin(_bridgeTrader)
                If _readyToSend Then
                    If TypeOf s Is CFXBStatEvent Then
                        If CType(s, CFXBStatEvent).Action = "login" Then
                            CType(s, CFXBStatEvent).Category = CType(_bridgeTrader, CBridgeTrader).AppName
                        End If
                    End If
                End If

            Next
        End SyncLock

    End Sub

    Friend Class GenericDataStruct
        ''' <summary>
        ''' The values a stat built from this snapshot carries (the stat classes read them).
        ''' </summary>
        Public appName, UserAgent, screenRes, colorDepth, clientID, appVersion, userID, locale, accountType, domain As String
        Public eventDateSet As Date
        Public ReadOnly S As String
        Public ReadOnly C As String
        Public ReadOnly V As String
        Public ReadOnly L As String
        Public ReadOnly T As String
        Public ReadOnly A As String
        Public ReadOnly Da As String
        Public ReadOnly Ds As DateTime
        Public ReadOnly Screen_URL As String
        Public ReadOnly Screen_Title As String
        Public ReadOnly Clicked_URL As String

        ''' <summary>
        ''' Parameters arrive in the order s, t, c, v, l but are stored by letter, so callers must
        ''' pass t second.
        ''' </summary>
        Public Sub New(s As String, t As String, c As String, v As String, l As String, a As String, da As String, ds As DateTime, Screen_URL As String, Screen_Title As String, Clicked_URL As String)
            Me.S = s
            Me.C = c
            Me.V = v
            Me.L = l
            Me.T = t
            Me.A = a
            Me.Da = da
            Me.Ds = ds
            Me.Screen_URL = Screen_URL
            Me.Screen_Title = Screen_Title
            Me.Clicked_URL = Clicked_URL
        End Sub
    End Class
End Class


<DataContract>
Public Class CFXBStatScreenView
    Inherits CFXBStat
    Public Sub New(ByRef s As IBridgeTrader, ScreenName As String, Width As Integer, Height As Integer)
        MyBase.New(s, ScreenName)
        Me.ScreenName = ScreenName
        ' Width 1024 and Height 768 give "1024x768"; if either is zero or negative, WindowSize
        ' stays Nothing.
        If Width > 0 And Height > 0 Then
            WindowSize = CStr(Width) + "x" + CStr(Height)
        End If

    End Sub


    ''' <summary>
    ''' Does the same as the trader constructor, but the base constructor takes its context from a
    ''' snapshot; it must be Friend because GenericDataStruct is Friend.
    ''' </summary>
    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, ScreenName As String, Width As Integer, Height As Integer)
        MyBase.New(s, ScreenName)
        Me.ScreenName = ScreenName
        If Width > 0 And Height > 0 Then
            WindowSize = CStr(Width) + "x" + CStr(Height)
        End If
    End Sub
    <DataMember(name:="vp")> Public WindowSize As String
End Class
<DataContract>
Public Class CFXBStatSession
    Inherits CFXBStat
    ''' <summary>
    ''' ses True marks a session start, which the trader constructor of CFXBStats records; False
    ''' marks a session end, which SerializeAndClear adds.
    ''' </summary>
    Public Sub New(ByRef s As IBridgeTrader, ses As Boolean)
        MyBase.New(s, "Sesh")
        Me.isSessionStart = ses
    End Sub
    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, ses As Boolean)
        MyBase.New(s, "sesh")
        Me.isSessionStart = ses
    End Sub
    <DataMember(name:="sessstart")> Public isSessionStart As Boolean
End Class

<DataContract>
Public Class CFXBStatTiming
    Inherits CFXBStat
    Public Sub New(ByRef s As IBridgeTrader, ScreenName As String, Category As String, Variable As String, Label As String, Time_ms As Integer)
        MyBase.New(s, ScreenName)
        Me.Category = Category
        Me.Variable = Variable
        Me.Label = Label
        Me.Time_ms = Time_ms
    End Sub
    ''' <summary>
    ''' Assigns the same fields as the trader constructor; only the source the base constructor
    ''' reads differs.
    ''' </summary>
    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, ScreenName As String, Category As String, Variable As String, Label As String, Time_ms As Integer)
        MyBase.New(s, ScreenName)
        Me.Category = Category
        Me.Variable = Variable
        Me.Label = Label
        Me.Time_ms = Time_ms
    End Sub

    <DataMember(name:="utc")> Public Category As String
    <DataMember(name:="utv")> Public Variable As String
    <DataMember(name:="utt")> Public Time_ms As Integer
    <DataMember(name:="utl")> Public Label As String
End Class
<DataContract>
Public Class CFXBStatPageView
    Inherits CFXBStat
    ''' <summary>
    ''' The base constructor receives the screen name, and this class adds only the location path,
    ''' written under "dp".
    ''' </summary>
    Public Sub New(ByRef s As IBridgeTrader, locationPath As String, ScreenName As String)
        MyBase.New(s, ScreenName)
        Me.LocationPath = locationPath
    End Sub
    Friend Sub New(ByRef s As CFXBStats.GenericDataStruct, locationPath As String, ScreenName As String)
        MyBase.New(s, ScreenName)
        Me.LocationPath = locationPath
    End Sub
    <DataMember(name:="dp")> Public LocationPath As String
End Class
