' Builds report categories from the report list XML that the trader's connector returns, loading
' them through an asynchronous delegate call. LoadReports starts LoadTheReports on a worker thread
' and WaitForload joins it, so the category collection fills in the background between the two
' calls. Each child of the XML root is filed under the category matching its category id
' attribute, and that category is created the first time its id appears. The node is then passed
' to the category's CReportCol, which turns it into a CReport keyed by report id.
Imports System.Xml
Imports System.Runtime.InteropServices
Imports BridgeTraderInterfaces
<ProgId("BTLNET.CReportCatCol")> _
Public Class CReportCatCol
    Implements BridgeTraderInterfaces.IReportCategoryCollection
    Private mCol As Collection = New Collection

    Private Delegate Sub LoadReportsCaller(ByRef bt As BridgeTraderInterfaces.IBridgeTrader)
    Private AsyncLoadCaller As LoadReportsCaller
    Private Ar As IAsyncResult
    Friend Sub LoadReports(ByRef s As BridgeTraderInterfaces.IBridgeTrader)
        ' The delegate and its IAsyncResult are kept in fields so that WaitForload can call
        ' EndInvoke on the same pair later.
        AsyncLoadCaller = New LoadReportsCaller(AddressOf LoadTheReports)
        Ar = AsyncLoadCaller.BeginInvoke(s, New AsyncCallback(AddressOf AsnycLoadReportsComplete), s)
    End Sub
    Friend Sub WaitForload()
        If Not (Ar Is Nothing) Then
            ' Blocks until the background load finishes, or ends the finished one; an exception
            ' from fetching or reading the XML is rethrown here.
            AsyncLoadCaller.EndInvoke(Ar.AsyncState, Ar)
            AsyncLoadCaller = Nothing
            Ar = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread once LoadTheReports returns or throws; AsyncState is the trader
    ''' passed as the last BeginInvoke argument.
    ''' </summary>
    Private Sub AsnycLoadReportsComplete(ByVal s As IAsyncResult)
        CType(s.AsyncState, CBridgeTrader).WriteLog("Async! Redy To Use Reports", ElsymLogger.LogLevel.Info, False)
    End Sub
    Private Sub LoadTheReports(ByRef s As BridgeTraderInterfaces.IBridgeTrader)
        ' A fresh collection replaces any earlier categories, so Count and Item can see a partly
        ' filled set until WaitForload returns.
        mCol = New Collection
        Dim OB As String = CType(s, CBridgeTrader).BTConnector.Reports()
        Dim Doc As New XmlDocument
        Dim cat As CReportCategory = Nothing
        Try
            Doc.LoadXml(OB)
            For Each el As XmlNode In Doc.DocumentElement.ChildNodes
                Dim id As String
                Try
                    id = GetAttributeValue(el, modBridgeTraderHelper.CategoryIdAttr, "")
                    ' For an id not yet stored, the lookup on the next line throws, the empty
                    ' Catch swallows it and cat stays Nothing, so a new category is made below.
                    If Not mCol.Contains(id) OrElse Not mCol.Item(id) Is Nothing Then
                        cat = mCol(GetAttributeValue(el, modBridgeTraderHelper.CategoryIdAttr, ""))
                    End If
                Catch ex As Exception

                End Try
                ' The category is created and keyed before AddReport checks the report id, so a
                ' node without one can still leave an empty category behind.
                If cat Is Nothing Then
                    cat = New CReportCategory
                    mCol.Add(cat, GetAttributeValue(el, modBridgeTraderHelper.CategoryIdAttr, ""))
                    cat.prvID = GetAttributeValue(el, modBridgeTraderHelper.CategoryIdAttr, "")
                    cat.prvName = GetAttributeValue(el, modBridgeTraderHelper.CategoryNameAttr, "")
                End If

                CType(CType(cat, BridgeTraderInterfaces.IReportCategory).Reports, CReportCol).AddReport(el, s)
                ' Resetting cat stops the next node from reusing this category when its own lookup
                ' fails.
                cat = Nothing
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function Count() As Integer Implements BridgeTraderInterfaces.IReportCategoryCollection.Count
        Count = mCol.Count
    End Function

    ''' <summary>
    ''' Index goes straight to the VB Collection: a number is a 1-based position and a string is a
    ''' category id.
    ''' </summary>
    Private ReadOnly Property Item(ByVal Index As Object) As BridgeTraderInterfaces.IReportCategory Implements BridgeTraderInterfaces.IReportCategoryCollection.Item
        Get
            Item = mCol.Item(Index)
        End Get
    End Property

End Class
<ProgId("BTLNET.CReportCategory")> _
Public Class CReportCategory
    Implements BridgeTraderInterfaces.IReportCategory
    Private mCol As IReportCollection = New CReportCol
    Private msID As String
    Private msName As String
    Private ReadOnly Property Hidden() As Boolean Implements BridgeTraderInterfaces.IReportCategory.Hidden
        Get
            ' The loop stops at the first visible report, so a category is hidden only when every
            ' report is; flags True then False exit on the second report with False. With no
            ' reports the loop never runs and the result stays False.
            For i = 1 To mCol.Count
                Hidden = mCol.Item(i).Hidden
                If Not Hidden Then
                    Exit Property
                End If
            Next
        End Get
    End Property

    Private ReadOnly Property ID() As String Implements BridgeTraderInterfaces.IReportCategory.ID
        Get
            ID = msID
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements BridgeTraderInterfaces.IReportCategory.Name
        Get
            Name = msName
        End Get
    End Property

    Private ReadOnly Property Reports() As BridgeTraderInterfaces.IReportCollection Implements BridgeTraderInterfaces.IReportCategory.Reports
        Get
            Reports = mCol
        End Get
    End Property


    ''' <summary>
    ''' LoadTheReports uses these write-only setters to fill ID and Name once, right after it
    ''' creates the category.
    ''' </summary>
    Friend WriteOnly Property prvID() As String
        Set(ByVal value As String)
            msID = value
        End Set
    End Property

    Friend WriteOnly Property prvName() As String
        Set(ByVal value As String)
            msName = value
        End Set
    End Property
End Class

<ProgId("BTLNET.CReportCol")> _
Public Class CReportCol
    Implements IReportCollection
    Private mCol As Collection = New Collection

    Private Function Count() As Integer Implements IReportCollection.Count
        Count = mCol.Count
    End Function

    Private ReadOnly Property Item(ByVal Index As Object) As IReport Implements IReportCollection.Item
        Get
            Item = mCol.Item(Index)
        End Get
    End Property
    Friend Sub AddReport(ByRef s As Xml.XmlNode, ByVal bt As BridgeTraderInterfaces.IBridgeTrader)
        Dim rep As CReport
        ' Nodes whose report id attribute is missing or empty add no report.
        If Len(GetAttributeValue(s, modBridgeTraderHelper.ReportIdAttr, "")) > 0 Then
            rep = New CReport
            rep.Initialize(s, bt)
            ' Reports are keyed by report id; a repeated id makes Add throw, which ends the outer
            ' loop in LoadTheReports and reaches WaitForload.
            mCol.Add(rep, GetAttributeValue(s, modBridgeTraderHelper.ReportIdAttr, ""))
        End If
    End Sub

End Class
