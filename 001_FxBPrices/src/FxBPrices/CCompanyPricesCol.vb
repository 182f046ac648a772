' Keeps a list of company price objects behind the ICompanyPricesCollection interface and turns
' them into, or rebuilds them from, one XML document whose root element is CompanyPricesCol.
' ExportXml gives each item this collection's export options, XML format and settings-GID flag for
' the length of its own export. Each item writes its node into the shared document, and then the
' item's own values are put back. ImportXml disposes the current items and builds a new
' CCompanyPrices for each child of the root, using the remote reference and flag given to the
' constructor. Item and Remove take 1-based indexes.
Option Strict On

Imports System.Xml
Imports FxBPricesInterfaces

Namespace FxBPrices
    Public Class CCompanyPricesCol
        Implements System.IDisposable
        Implements ICompanyPricesCollection
        ''' <summary>
        ''' Root element name, used both when writing and when checking on import; a document with
        ''' any other root imports nothing.
        ''' </summary>
        Private Const CompanyPricesColTag As String = "CompanyPricesCol"
        Private m_ExportOptions As ExportOptionValues
        Private m_XMLFormat As FxBXMLFormat
        Private m_FxBPrices As IFxBPricesRemote2
        Private m_OnlyExportIDs As Boolean
        Private m_OnlyExportSettingsGIDs As Boolean
        ''' <summary>
        ''' ClearEx, ExportXml and Dispose cast every entry to CCompanyPrices, so adding another
        ''' ICompanyPrices implementation makes those calls throw InvalidCastException.
        ''' </summary>
        Private mcolCompanyPrices As List(Of ICompanyPrices) = New List(Of ICompanyPrices)
        ''' <summary>
        ''' r is kept and passed to every item that ImportXml creates; x sets the settings-GID flag
        ''' used on every export and import, and no member changes it afterwards.
        ''' </summary>
        Public Sub New(ByRef r As IFxBPricesRemote2, x As Boolean)
            m_FxBPrices = r
            m_OnlyExportSettingsGIDs = x
            ClearEx()
        End Sub
        ''' <summary>
        ''' Disposes and removes every item, then resets ExportOptions and OnlyExportIDs; XMLFormat
        ''' and the constructor values stay as they are.
        ''' </summary>
        Private Sub ClearEx()
            Dim i As ICompanyPrices
            Dim cp As CCompanyPrices
            For Each i In mcolCompanyPrices
                cp = (CType(i, CCompanyPrices))
                cp.Dispose()
            Next i
            mcolCompanyPrices.Clear()
            m_ExportOptions = ExportOptionValues.None
            m_OnlyExportIDs = False
        End Sub
        Private Sub Add(CompanyPrices As ICompanyPrices) Implements ICompanyPricesCollection.Add
            mcolCompanyPrices.Add(CompanyPrices)
        End Sub
        Private ReadOnly Property Count() As Integer Implements ICompanyPricesCollection.Count
            Get
                Return mcolCompanyPrices.Count
            End Get
        End Property
        Private Property ExportOptions() As ExportOptionValues Implements ICompanyPricesCollection.ExportOptions
            Get
                Return m_ExportOptions
            End Get
            Set(ByVal value As ExportOptionValues)
                m_ExportOptions = value
            End Set
        End Property
        Private ReadOnly Property Item(Index As Integer) As ICompanyPrices Implements ICompanyPricesCollection.Item
            Get
                ' Converts the 1-based index: with 3 items, Index 3 returns list position 2, while
                ' Index 4 fails the test and gives Nothing. Index 0 passes the test and then
                ' throws from the list.
                If mcolCompanyPrices.Count >= Index Then
                    Return mcolCompanyPrices(Index - 1)
                End If
                Item = Nothing
            End Get
        End Property
        Private Property OnlyExportIDs() As Boolean Implements ICompanyPricesCollection.OnlyExportIDs
            Get
                Return m_OnlyExportIDs
            End Get
            Set(ByVal value As Boolean)
                m_OnlyExportIDs = value
            End Set
        End Property
        Private Property XMLFormat() As FxBXMLFormat Implements ICompanyPricesCollection.XMLFormat
            Get
                Return m_XMLFormat
            End Get
            Set(ByVal value As FxBXMLFormat)
                m_XMLFormat = value
            End Set
        End Property
        Private Function ExportXml() As String Implements ICompanyPricesCollection.ExportXml
            Dim i As ICompanyPrices
            Dim cp As CCompanyPrices
            Dim n As XmlNode
            Dim doc As XmlDocument = Nothing
            Dim xml As String
            Dim ex As ExportOptionValues
            Dim fxbtsf As FxBXMLFormat
            Dim oo As Boolean
            ' An empty collection yields an empty string, not a document that holds only its root.
            If mcolCompanyPrices.Count <= 0 Then
                Return String.Empty
            Else
                CreateNewXMLDoc(doc)

                For Each i In mcolCompanyPrices
                    cp = (CType(i, CCompanyPrices))
                    ' Saves the item's own settings so the overrides below only apply while this
                    ' export runs.
                    ex = i.ExportOptions
                    fxbtsf = i.XMLFormat
                    oo = i.SettingsModels.OnlyExportSettingsGIDs
                    cp.ExportOptions = Me.ExportOptions
                    cp.XMLFormat = Me.XMLFormat
                    cp.SettingsModels.OnlyExportSettingsGIDs = m_OnlyExportSettingsGIDs
                    ' ExportxmlEx builds the node in the shared document so it can be appended
                    ' below.
                    n = cp.ExportxmlEx(doc, Nothing)
                    ' Only nodes that produced markup are appended; ChildNodes(0) is the
                    ' CompanyPricesCol root made by CreateNewXMLDoc.
                    If n.OuterXml.Length > 0 Then
                        doc.ChildNodes(0).AppendChild(n)
                    End If
                    i.ExportOptions = ex
                    i.XMLFormat = fxbtsf
                    i.SettingsModels.OnlyExportSettingsGIDs = oo
                Next i
                xml = doc.OuterXml
            End If
            Return xml
        End Function
        Private Sub ImportXml(ByVal Xml As String) Implements ICompanyPricesCollection.ImportXml
            Dim cp As CCompanyPrices
            Dim i As Integer
            Dim j As Integer
            Dim doc As XmlDocument = New XmlDocument
            ' With no resolver, external resources referenced by the XML are not fetched while
            ' loading.
            doc.XmlResolver = Nothing
            ' Empty input leaves the current items alone; otherwise they are disposed before
            ' parsing, so input that LoadXml rejects leaves the collection empty.
            If Len(Xml) > 0 Then
                ClearEx()
                doc.LoadXml(Xml)
                If doc.ChildNodes.Count > 0 Then
                    If doc.DocumentElement.Name = CompanyPricesColTag Then
                        j = doc.DocumentElement.ChildNodes.Count - 1
                        ' Each child of the root becomes one new item, in document order; for
                        ' example, three children give Count 3.
                        For i = 0 To j
                            cp = New CCompanyPrices(m_FxBPrices, m_OnlyExportSettingsGIDs)
                            cp.ImportxmlEx(doc.DocumentElement.ChildNodes(i), True)
                            mcolCompanyPrices.Add(cp)
                        Next i
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' ByRef, so the caller's variable receives the new document with the root already
        ''' appended.
        ''' </summary>
        Private Sub CreateNewXMLDoc(ByRef doc As XmlDocument)
            doc = New XmlDocument
            Dim n As XmlNode = modSharedFunctions.CreateXMLNode(doc, CompanyPricesColTag)
            doc.AppendChild(n)
        End Sub
        Private Sub Remove(Index As Integer) Implements ICompanyPricesCollection.Remove
            ' Uses the same 1-based index as Item: Index 1 removes the first item, and Index 0
            ' throws.
            mcolCompanyPrices.RemoveAt(Index - 1)
        End Sub
        Private disposedValue As Boolean ' To detect redundant calls
        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Items are disposed only on the first call, and only when disposing is True.
            If Not Me.disposedValue Then
                If disposing Then
                    Dim i As ICompanyPrices
                    Dim cp As CCompanyPrices
                    For Each i In mcolCompanyPrices
                        cp = (CType(i, CCompanyPrices))
                        cp.Dispose()
                    Next i
                    mcolCompanyPrices.Clear()
                    m_FxBPrices = Nothing
                End If
            End If
            ' Set even when disposing is False, so a later Dispose() call does no cleanup.
            Me.disposedValue = True
        End Sub
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' The cleanup has already run, so no finalizer call is needed.
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
