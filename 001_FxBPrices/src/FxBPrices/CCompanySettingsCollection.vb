' Keeps company settings keyed by model number in a sorted list and converts them to and from XML.
' Add takes the key from the entry's first prices-settings item and overwrites any entry already
' stored under that number. Imports read each child of the root element, parse it into the entry
' already held for its model number or into a new one, and add it back. Exports put every entry's
' XML under a collection or options root node, chosen by XMLFormat. Clone caches a deep copy and
' hands it out again until a key or GID in this list no longer matches it.
Namespace FxBPrices

    Public Class CCompanySettingsCollection
        Implements FxBPricesInterfaces.ICompanySettingsCollection, IEnumerable, IDisposable
#Region "Members"

        '=========================================================================
        ' Variables
        '=========================================================================

        Private m_CSList As SortedList(Of UInt16, FxBPricesInterfaces.ICompanySettings)

        ''' <summary>
        ''' Set through XMLFormat. It is copied onto each entry before that entry's XML is built,
        ''' and it picks the root node name in BuildXml, BuildDiffXml and ReadSettingsNode.
        ''' </summary>
        Private m_SelectedFxBFormat As FxBPricesInterfaces.FxBXMLFormat

        ''' <summary>
        ''' Stored by the OnlyExportSettingsGIDs setter and pushed onto the entries present at that
        ''' moment; Add does not apply it to entries added later.
        ''' </summary>
        Private m_ExportSettingsGIDs As Boolean

        ''' <summary>
        ''' Handed to each CCompanySettings that ReadSettingsNode creates. It is cleared in copies
        ''' and on Dispose.
        ''' </summary>
        Private m_PricesColl As FxBPricesInterfaces.ICompanyPrices

        ''' <summary>
        ''' Copy cached by Clone and returned again until a key or GID in m_CSList no longer matches
        ''' it.
        ''' </summary>
        Private m_MinPricingCSColl As CCompanySettingsCollection

        Private disposed As Boolean

#End Region
#Region "Constructor And Destuction"

        Public Sub New(ByRef PricesColl As FxBPricesInterfaces.ICompanyPrices)
            m_CSList = New SortedList(Of UInt16, FxBPricesInterfaces.ICompanySettings)

            disposed = False
            m_PricesColl = PricesColl
        End Sub

        ''' <summary>
        ''' Deep-copy constructor used by Clone. It chains to the public constructor and then drops
        ''' the prices collection, so entries that an import later creates in the copy get Nothing
        ''' for it.
        ''' </summary>
        Private Sub New(ByRef CSColl As CCompanySettingsCollection)

            Me.New(CSColl.m_PricesColl)

            m_PricesColl = Nothing

            ' Replaces the list built by the chained constructor with one sized to the source's
            ' count, filled with clones of each entry. An entry that is not a CCompanySettings
            ' makes the DirectCast throw.
            m_CSList = New SortedList(Of UInt16, FxBPricesInterfaces.ICompanySettings)(CSColl.m_CSList.Count)
            For Each it In CSColl.m_CSList

                m_CSList.Add(it.Key, DirectCast(it.Value, CCompanySettings).Clone())
            Next


        End Sub

        ''' <summary>
        ''' Checks the cache key by key against this list and rebuilds only when a key is missing or
        ''' its GID differs. For example, with this list {1: A, 2: B} and cache {1: A, 2: C}, key 2
        ''' fails, so a new copy is made. Callers share the returned instance.
        ''' </summary>
        Friend Function Clone() As CCompanySettingsCollection

            If m_MinPricingCSColl IsNot Nothing Then
                For Each itSS As KeyValuePair(Of UInt16, FxBPricesInterfaces.ICompanySettings) In m_CSList

                    Dim oMinPricingSS As FxBPricesInterfaces.ICompanySettings = Nothing
                    If m_MinPricingCSColl.m_CSList.TryGetValue(itSS.Key, oMinPricingSS) Then

                        If (DirectCast(oMinPricingSS, CCompanySettings)).GID = (DirectCast(itSS.Value, CCompanySettings)).GID Then
                            Continue For
                        End If
                    End If

                    m_MinPricingCSColl = Nothing
                    Exit For

                Next
            End If

            If m_MinPricingCSColl Is Nothing Then
                m_MinPricingCSColl = New CCompanySettingsCollection(Me)
            End If

            Return m_MinPricingCSColl

        End Function

        ''' <summary>
        ''' Standard dispose pattern. On the managed path each non-null entry is disposed through
        ''' IDisposable and the list is emptied. On either path the references are released and the
        ''' disposed flag is set, so a second call does nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ' Free other state (managed objects).	
                    If m_CSList IsNot Nothing Then

                        For Each itCS In m_CSList.Values

                            If itCS IsNot Nothing Then
                                DirectCast(itCS, IDisposable).Dispose()
                            End If
                            itCS = Nothing

                        Next

                        m_CSList.Clear()

                    End If

                End If

                ' Free your own state (unmanaged objects).
                ' Set large fields to null.
                m_CSList = Nothing

                m_PricesColl = Nothing

            End If

            Me.disposed = True

        End Sub

#End Region
#Region "Properties"

        ''' <summary>
        ''' Shrinks the list's capacity down to its count. It does nothing when the two are already
        ''' equal.
        ''' </summary>
        Friend Sub TrimExcess()

            If m_CSList.Capacity > m_CSList.Count Then
                m_CSList.Capacity = m_CSList.Count
            End If

        End Sub

        ''' <summary>
        ''' Assigning through the indexer replaces an entry that has the same model number instead
        ''' of throwing. The Integer key is narrowed to UInt16.
        ''' </summary>
        Public Sub Add(ByVal CompanySettings As FxBPricesInterfaces.ICompanySettings) Implements FxBPricesInterfaces.ICompanySettingsCollection.Add
            Dim nModelNumber As Integer = GetModelNumber(CompanySettings)
            m_CSList(nModelNumber) = CompanySettings

        End Sub

        ''' <summary>
        ''' Returns the ModelNumber setting of the first item the entry enumerates. An entry with no
        ''' items gives 0, so all such entries share key 0.
        ''' </summary>
        Friend Function GetModelNumber(ByRef CompanySettings As FxBPricesInterfaces.ICompanySettings) As Integer
            Dim nModelNumber As Integer = 0

            For Each oPricesSettings As FxBPricesInterfaces.IPricesSettings In CompanySettings

                nModelNumber = CInt(oPricesSettings.SettingsData(FxBPricesInterfaces.SettingValueTypes.ModelNumber))
                Exit For
            Next
            Return nModelNumber

        End Function

        ''' <summary>
        ''' Returns the live list, not a copy. BuildDiffXml reads another collection's entries
        ''' through it.
        ''' </summary>
        Friend ReadOnly Property CSList() As SortedList(Of UInt16, FxBPricesInterfaces.ICompanySettings)
            Get

                Return m_CSList

            End Get

        End Property

        Public ReadOnly Property Count() As Integer Implements FxBPricesInterfaces.ICompanySettingsCollection.Count
            Get
                Count = m_CSList.Count
            End Get

        End Property

        ''' <summary>
        ''' Returns Nothing for an absent model number. A number outside the UInt16 range makes the
        ''' conversion throw instead.
        ''' </summary>
        Default Public ReadOnly Property SettingsData(ByVal ModelNumber As Integer) As FxBPricesInterfaces.ICompanySettings Implements FxBPricesInterfaces.ICompanySettingsCollection.SettingsData
            Get
                Dim oCompanySettings As FxBPricesInterfaces.ICompanySettings = Nothing
                If m_CSList.TryGetValue(CType(ModelNumber, UInt16), oCompanySettings) Then

                    SettingsData = oCompanySettings
                Else
                    SettingsData = Nothing
                End If

            End Get
        End Property

        ''' <summary>
        ''' Takes the latest EntryDate of PricesSettings(12) across all entries, starting from 1
        ''' January 1900. An empty collection, or one whose dates are all earlier, returns that
        ''' start date.
        ''' </summary>
        Public ReadOnly Property MaxEntryDate() As System.DateTime Implements FxBPricesInterfaces.ICompanySettingsCollection.MaxEntryDate
            Get
                MaxEntryDate = New System.DateTime(1900, 1, 1)

                For Each it In m_CSList.Values
                    If it.PricesSettings(12).EntryDate > MaxEntryDate Then
                        MaxEntryDate = it.PricesSettings(12).EntryDate
                    End If
                Next
            End Get

        End Property

        ''' <summary>
        ''' Removing a model number that is not present leaves the list unchanged.
        ''' </summary>
        Public Sub Remove(ByVal ModelNumber As Integer) Implements FxBPricesInterfaces.ICompanySettingsCollection.Remove

            m_CSList.Remove(CType(ModelNumber, UInt16))

        End Sub

        ''' <summary>
        ''' Builds the full tree in a fresh document with non-simple model nodes and returns its
        ''' outer XML.
        ''' </summary>
        Public Function ExportXML() As String Implements FxBPricesInterfaces.ICompanySettingsCollection.ExportXML

            Dim ApplicationXMLData As Xml.XmlDocument = New Xml.XmlDocument()
            ApplicationXMLData.AppendChild(ApplicationXMLData.ImportNode(BuildXml(ApplicationXMLData, False), True))

            Return ApplicationXMLData.OuterXml

        End Function

        ''' <summary>
        ''' Passes True, which reaches ParseNode as UpdateCompany. ImportXmlMerge passes False.
        ''' </summary>
        Public Sub ImportXML(ByVal Xml As String) Implements FxBPricesInterfaces.ICompanySettingsCollection.ImportXML

            ImportXmlData(Xml, True)

        End Sub

        ''' <summary>
        ''' An empty string does nothing. Only the document's root element is read, and it is skipped
        ''' silently when it carries attributes.
        ''' </summary>
        Private Sub ImportXmlData(ByVal pXml As String, ByVal pReplace As Boolean)
            Dim ApplicationXMLData As Xml.XmlDocument = New Xml.XmlDocument()
            Dim XmlNode As Xml.XmlNode = Nothing


            If Len(pXml) > 0 Then

                ' Clearing the resolver keeps LoadXml from fetching external DTDs or entities.
                ' Malformed text still throws from LoadXml.
                ApplicationXMLData.XmlResolver = Nothing
                ApplicationXMLData.LoadXml(pXml)
                If ApplicationXMLData.DocumentElement IsNot Nothing AndAlso ApplicationXMLData.DocumentElement.Attributes.Count <= 0 Then

                    XmlNode = ApplicationXMLData.DocumentElement

                    ReadSettingsNode(XmlNode, pReplace)

                End If

            End If

        End Sub

        Public Property XMLFormat() As FxBPricesInterfaces.FxBXMLFormat Implements FxBPricesInterfaces.ICompanySettingsCollection.XMLFormat
            Get
                XMLFormat = m_SelectedFxBFormat

            End Get
            Set(ByVal Value As FxBPricesInterfaces.FxBXMLFormat)

                m_SelectedFxBFormat = Value

            End Set
        End Property

        ''' <summary>
        ''' Walks the other collection's entries, looking each one up here by the model number read
        ''' from the entry itself. An entry missing here is written in full. A matching entry writes
        ''' this side's ExportToXml result against the other entry, which is appended only when it
        ''' is not Nothing. Entries found only in this collection produce no output. XMLFormat is
        ''' overwritten on whichever entry is used.
        ''' </summary>
        Friend Function BuildDiffXml(ByRef pColl As FxBPricesInterfaces.ICompanySettingsCollection) As System.Xml.XmlNode
            Dim thisNode As System.Xml.XmlNode = Nothing
            Dim pSS As FxBPricesInterfaces.ICompanySettings = Nothing
            Dim pNode As System.Xml.XmlNode
            Dim XMLData As System.Xml.XmlDocument
            Dim it As FxBPricesInterfaces.ICompanySettings
            Dim nKey As Integer

            ' The argument must be a CCompanySettingsCollection, or the DirectCast throws.
            Dim oSSColl As SortedList(Of UInt16, FxBPricesInterfaces.ICompanySettings) = (DirectCast(pColl, CCompanySettingsCollection)).CSList

            XMLData = New System.Xml.XmlDocument()
            thisNode = modSharedFunctions.CreateXMLNode(XMLData, modSharedFunctions.CompanySettingsCollNodeName)
            ' Any format other than legacy swaps the collection node created above for an options
            ' root node.
            If m_SelectedFxBFormat <> FxBPricesInterfaces.FxBXMLFormat.FxB_LEGACY_XML Then
                thisNode = modSharedFunctions.CreateXMLNode(XMLData, modSharedFunctions.OptionsRootNodeName)

            End If

            For Each it In oSSColl.Values

                nKey = GetModelNumber(it)

                If Not m_CSList.TryGetValue(CType(nKey, UShort), pSS) Then

                    it.XMLFormat = m_SelectedFxBFormat
                    thisNode.AppendChild(XMLData.ImportNode((DirectCast(it, CCompanySettings)).SettingsData.BuildXmlNode(XMLData, False), True))

                Else

                    pSS.XMLFormat = m_SelectedFxBFormat
                    pNode = (DirectCast(pSS, CCompanySettings)).SettingsData.ExportToXml((DirectCast(it, CCompanySettings)).SettingsData)

                    If pNode IsNot Nothing Then
                        thisNode.AppendChild(XMLData.ImportNode(pNode, True))

                    End If
                End If


            Next

            Return thisNode

        End Function

        ''' <summary>
        ''' The legacy format uses the collection node name and every other format uses the options
        ''' root. Both branches emit every entry in ascending model-number order, with
        ''' SimpleModelNode passed through, and overwrite each entry's XMLFormat.
        ''' </summary>
        Friend Function BuildXml(ByRef XMLData As System.Xml.XmlDocument, Optional ByVal SimpleModelNode As Boolean = False) As System.Xml.XmlNode
            Dim thisNode As System.Xml.XmlNode
            If m_SelectedFxBFormat = FxBPricesInterfaces.FxBXMLFormat.FxB_LEGACY_XML Then

                thisNode = modSharedFunctions.CreateXMLNode(XMLData, modSharedFunctions.CompanySettingsCollNodeName)

                For Each oCompanySettings As FxBPricesInterfaces.ICompanySettings In m_CSList.Values

                    oCompanySettings.XMLFormat = m_SelectedFxBFormat
                    Dim oSettingsData As FxBPricesExport.PricesExporter = DirectCast(oCompanySettings, CCompanySettings).SettingsData

                    thisNode.AppendChild(XMLData.ImportNode(oSettingsData.BuildXmlNode(XMLData, SimpleModelNode), True))

                Next

                Return thisNode
            Else
                thisNode = modSharedFunctions.CreateXMLNode(XMLData, modSharedFunctions.OptionsRootNodeName)

            End If

            For Each oCompanySettings As FxBPricesInterfaces.ICompanySettings In m_CSList.Values

                oCompanySettings.XMLFormat = m_SelectedFxBFormat
                Dim oSettingsData As FxBPricesExport.PricesExporter = DirectCast(oCompanySettings, CCompanySettings).SettingsData
                thisNode.AppendChild(XMLData.ImportNode(oSettingsData.BuildXmlNode(XMLData, SimpleModelNode), True))

            Next

            Return thisNode
        End Function

        ''' <summary>
        ''' Reads each child of CollNode as one entry. An existing entry is parsed into in place and
        ''' a missing one is created; Add then files it under the model number the entry now holds.
        ''' </summary>
        Friend Sub ReadSettingsNode(ByRef CollNode As System.Xml.XmlNode, ByVal UpdateCompany As Boolean)

            Dim CS As CCompanySettings
            Dim node As System.Xml.XmlNode
            Dim tmpNode As String
            Dim XMLData As System.Xml.XmlDocument
            Dim nKey As Integer
            Dim OldSS As FxBPricesInterfaces.ICompanySettings
            XMLData = New System.Xml.XmlDocument()
            ' A node that is neither root name is taken as a single entry and wrapped in a new
            ' root, so the loop below sees it as the only child. Because CollNode is ByRef, the
            ' caller's variable now points to the wrapper.
            If CollNode.Name <> modSharedFunctions.CompanySettingsCollNodeName And CollNode.Name <> modSharedFunctions.OptionsRootNodeName Then
                tmpNode = modSharedFunctions.CompanySettingsCollNodeName
                If m_SelectedFxBFormat = FxBPricesInterfaces.FxBXMLFormat.FxB_OPTIONS_ROOT_XML Then
                    tmpNode = modSharedFunctions.OptionsRootNodeName

                End If
                node = XMLData.CreateNode(Xml.XmlNodeType.Element, tmpNode, "")
                node.AppendChild(XMLData.ImportNode(CollNode, True))
                CollNode = node
            End If
            ' Every child is treated as an entry whatever its name; a child without a model number
            ' part gets key 0.
            For Each node In CollNode.ChildNodes

                nKey = GetModelNumber(node)

                OldSS = Me.SettingsData(nKey)
                If OldSS IsNot Nothing Then
                    CS = DirectCast(OldSS, CCompanySettings)
                Else
                    CS = New CCompanySettings(m_PricesColl)
                End If
                CS.SettingsData.ParseNode(node, UpdateCompany)
                Me.Add(CS)

            Next

        End Sub

        ''' <summary>
        ''' Scans the children in order and returns the first number found, either the text of a
        ''' model-number child inside a model node or a model-number attribute on a model-attribute
        ''' node. If neither exists it returns 0, and non-numeric text makes CInt throw. For
        ''' example, a model node whose number child holds 7 returns 7.
        ''' </summary>
        Private Function GetModelNumber(ByVal pNode As System.Xml.XmlNode) As Integer
            Dim ModelNumber As Integer
            Dim seltedNode As System.Xml.XmlNode
            Dim pAttrib As Xml.XmlAttribute

            If pNode.ChildNodes.Count() > 0 Then
                For Each seltedNode In pNode.ChildNodes
                    If seltedNode.Name = modSharedFunctions.ModelNodeName Then
                        For Each xNode As System.Xml.XmlNode In seltedNode.ChildNodes
                            If xNode.Name = modSharedFunctions.ModelNumberNodeName Then
                                ModelNumber = CInt(xNode.InnerText)
                                Return ModelNumber

                            End If
                        Next

                    End If
                    If seltedNode.Name = modSharedFunctions.ModelAttribNodeName Then
                        For Each pAttrib In seltedNode.Attributes
                            If pAttrib.Name = modSharedFunctions.ModelNumberAttribName Then
                                ModelNumber = CInt(pAttrib.InnerText)
                                Return ModelNumber

                            End If
                        Next
                    End If

                Next
            End If

            Return ModelNumber

        End Function
        ''' <summary>
        ''' The keys come from the sorted list, so the array is ascending. An empty collection gives
        ''' a zero-length array, since the upper bound works out to -1.
        ''' </summary>
        Public ReadOnly Property ModelNumbers() As Integer() Implements FxBPricesInterfaces.ICompanySettingsCollection.ModelNumbers
            Get
                Dim aModelNumbers(m_CSList.Keys.Count - 1) As Integer
                For it As Integer = 0 To m_CSList.Keys.Count - 1
                    aModelNumbers(it) = m_CSList.Keys(it)
                Next

                Return aModelNumbers
            End Get
        End Property


        ''' <summary>
        ''' Returns only the differences, as built by BuildDiffXml with the argument as the other
        ''' side.
        ''' </summary>
        Public Function ExportXmlDiff(ByVal CompanySettingsCollection As FxBPricesInterfaces.ICompanySettingsCollection) As String Implements FxBPricesInterfaces.ICompanySettingsCollection.ExportXmlDiff

            Return BuildDiffXml(CompanySettingsCollection).OuterXml

        End Function

        ''' <summary>
        ''' Passes False, which reaches ParseNode as UpdateCompany.
        ''' </summary>
        Public Sub ImportXmlMerge(ByVal XML As String) Implements FxBPricesInterfaces.ICompanySettingsCollection.ImportXmlMerge
            ImportXmlData(XML, False)

        End Sub

        ''' <summary>
        ''' The getter returns only the stored flag, while the setter also pushes the value onto
        ''' every entry currently held.
        ''' </summary>
        Public Property OnlyExportSettingsGIDs() As Boolean Implements FxBPricesInterfaces.ICompanySettingsCollection.OnlyExportSettingsGIDs

            Get
                OnlyExportSettingsGIDs = m_ExportSettingsGIDs

            End Get
            Set(ByVal Value As Boolean)

                m_ExportSettingsGIDs = Value

                For Each it In m_CSList.Values

                    it.OnlyExportSettingsGIDs = Value

                Next

            End Set

        End Property

        Public Property UseSettingsModel() As Integer Implements FxBPricesInterfaces.ICompanySettingsCollection.UseSettingsModel
            Get
                Throw New Exception("")

            End Get
            Set(ByVal Value As Integer)
                Throw New Exception("")

            End Set
        End Property

        ''' <summary>
        ''' Enumerates the live values in ascending model-number order. Changing the list during
        ''' enumeration makes the enumerator throw.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

            Return m_CSList.Values.GetEnumerator

        End Function

        ''' <summary>
        ''' Runs the managed cleanup and skips finalization for this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)

            GC.SuppressFinalize(Me)
        End Sub

#End Region


    End Class

End Namespace
