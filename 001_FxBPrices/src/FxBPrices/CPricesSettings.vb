Imports System.Xml
Imports FxBPricesInterfaces

Namespace FxBPrices

    ''' <summary>
    ''' The pricing-model settings of one expiry: the values by SettingValueTypes (smile, spread,
    ''' model number...), the expiry with its cut time, the tenor it was asked for and the date it
    ''' was entered. As XML it is a period node of PricesExporter: attributes, or child elements
    ''' for FxBXMLFormat.fbxErrorString, named after the SettingValueTypes members.
    ''' </summary>
    Public Class CPricesSettings
        Implements IPricesSettings

        Private Const EntryDateName As String = "EntryDate"
        Private Const TenorName As String = "Tenor"

        Private ReadOnly _companyPrices As ICompanyPrices
        Private ReadOnly _calendar As IFXCalendar
        Private _values As New SortedList(Of SettingValueTypes, Double)
        Private _entryDate As Date
        Private _expirationDate As Date
        Private _tenor As String

        Public Sub New(companyPrices As ICompanyPrices, calendar As IFXCalendar)
            _companyPrices = companyPrices
            _calendar = calendar
        End Sub

        ''' <summary>Counts the changes, so copies and caches can tell whether they are current.</summary>
        Friend Property Version As Integer

        Public Property OnlyExportGIDs As Boolean Implements IPricesSettings.OnlyExportGIDs
        Public Property XMLFormat As FxBXMLFormat Implements IPricesSettings.XMLFormat

        ''' <summary>A copy with the same values and Version.</summary>
        Friend Function Clone() As CPricesSettings
            Dim copy As CPricesSettings = CType(MemberwiseClone(), CPricesSettings)
            SyncLock _values
                copy._values = New SortedList(Of SettingValueTypes, Double)(_values)
            End SyncLock
            Return copy
        End Function

        Public Property EntryDate As Date Implements IPricesSettings.EntryDate
            Get
                Return _entryDate
            End Get
            Set(value As Date)
                _entryDate = value
                Version += 1
            End Set
        End Property

        Public Property ExpirationDate As Date Implements IPricesSettings.ExpirationDate
            Get
                Return _expirationDate
            End Get
            Set(value As Date)
                _expirationDate = value
                Version += 1
            End Set
        End Property

        Public Property Tenor As String
            Get
                Return _tenor
            End Get
            Set(value As String)
                _tenor = value
                Version += 1
            End Set
        End Property

        ''' <summary>The cut time of the expiry (the time of day of ExpirationDate), for any day.</summary>
        Default Public ReadOnly Property CutTime(day As Date) As TimeSpan
            Get
                Return _expirationDate.TimeOfDay
            End Get
        End Property

        Public Property SettingsData(SettingType As SettingValueTypes) As Double Implements IPricesSettings.SettingsData
            Get
                Return _SettingsData(SettingType, False)
            End Get
            Set(value As Double)
                SyncLock _values
                    _values(SettingType) = value
                End SyncLock
                Version += 1
            End Set
        End Property

        ''' <summary>
        ''' The stored value, 0 when none. Unless storedOnly, EXP_ExpiryDays that is not stored
        ''' reads as the days from the entry date to the expiry.
        ''' </summary>
        Friend Function _SettingsData(settingType As SettingValueTypes, storedOnly As Boolean) As Double
            Dim value As Double
            SyncLock _values
                If _values.TryGetValue(settingType, value) Then Return value
            End SyncLock
            If Not storedOnly AndAlso settingType = SettingValueTypes.EXP_ExpiryDays AndAlso _entryDate <> Date.MinValue Then
                Return (_expirationDate.Date - _entryDate.Date).TotalDays
            End If
            Return 0
        End Function

        ''' <summary>No strike bound (0): the settings hold no strike range.</summary>
        Public ReadOnly Property MinimumStrike(feedType As FeedTypes) As Double Implements IPricesSettings.MinimumStrike
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property MaximumStrike(feedType As FeedTypes) As Double Implements IPricesSettings.MaximumStrike
            Get
                Return 0
            End Get
        End Property

        Public Function ExportXml() As String Implements IPricesSettings.ExportXml
            Return BuildPeriodNodeWithExpiry(New XmlDocument).OuterXml
        End Function

        ''' <summary>Replaces the settings with those of the XML.</summary>
        Public Sub ImportXml(Xml As String) Implements IPricesSettings.ImportXml
            ReadPeriodNode(LoadNode(Xml), True)
        End Sub

        ''' <summary>Sets only what the XML holds.</summary>
        Public Sub ImportXmlMerge(Xml As String) Implements IPricesSettings.ImportXmlMerge
            ReadPeriodNode(LoadNode(Xml), False)
        End Sub

        Private Shared Function LoadNode(xml As String) As XmlNode
            Dim doc As New XmlDocument With {.XmlResolver = Nothing}
            doc.LoadXml(xml)
            Return doc.DocumentElement
        End Function

        ''' <summary>Reads a period node; replace first clears the values.</summary>
        Friend Sub ReadPeriodNode(ByVal node As XmlNode, ByVal replace As Boolean)
            Dim texts As New Dictionary(Of String, String)
            For Each attribute As XmlAttribute In node.Attributes
                texts(attribute.Name) = attribute.Value
            Next
            For Each child As XmlNode In node.ChildNodes
                If child.NodeType = XmlNodeType.Element Then texts(child.Name) = child.InnerText
            Next
            SyncLock _values
                If replace Then _values.Clear()
                For Each text As KeyValuePair(Of String, String) In texts
                    Dim settingType As SettingValueTypes
                    Select Case text.Key
                        Case modSharedFunctions.ExpiryAttribName, modSharedFunctions.ExpiryNodeName
                            _expirationDate = modSharedFunctions.ParseXmlDate(text.Value)
                        Case EntryDateName
                            _entryDate = modSharedFunctions.ParseXmlDate(text.Value)
                        Case TenorName
                            _tenor = text.Value
                        Case Else
                            If [Enum].TryParse(text.Key, settingType) AndAlso [Enum].IsDefined(GetType(SettingValueTypes), settingType) Then
                                _values(settingType) = modSharedFunctions.ParseXmlDouble(text.Value, 0)
                            End If
                    End Select
                Next
            End SyncLock
            Version += 1
        End Sub

        ''' <summary>
        ''' The period node; the expiry only as an attribute (an expiry element would keep the
        ''' exporter from adding the node). With OnlyExportGIDs, the expiry alone.
        ''' </summary>
        Friend Function BuildPeriodNode(ByVal doc As XmlDocument) As XmlNode
            Dim node As XmlNode = NewNode(doc)
            If Not ElementLayout Then Write(node, ExpiryName, _expirationDate)
            If OnlyExportGIDs Then Return node
            If _entryDate <> Date.MinValue Then Write(node, EntryDateName, _entryDate)
            If Not String.IsNullOrEmpty(_tenor) Then Write(node, TenorName, _tenor)
            SyncLock _values
                For Each value As KeyValuePair(Of SettingValueTypes, Double) In _values
                    Write(node, value.Key.ToString(), value.Value)
                Next
            End SyncLock
            Return node
        End Function

        ''' <summary>The period node with its expiry.</summary>
        Friend Function BuildPeriodNodeWithExpiry(ByVal doc As XmlDocument) As XmlNode
            Dim node As XmlNode = BuildPeriodNode(doc)
            If ElementLayout Then Write(node, ExpiryName, _expirationDate)
            Return node
        End Function

        ''' <summary>
        ''' What other holds differently, as a period node with other's values, its model number (when
        ''' set) and its expiry; a node with nothing in it when both are the same.
        ''' </summary>
        Friend Function BuildDiffNode(ByVal other As IPricesSettings) As XmlNode
            Dim source As CPricesSettings = CType(other, CPricesSettings)
            Dim node As XmlNode = NewNode(New XmlDocument)
            If source._entryDate <> _entryDate Then Write(node, EntryDateName, source._entryDate)
            If source._tenor <> _tenor Then Write(node, TenorName, source._tenor)
            Dim types As New SortedSet(Of SettingValueTypes)(_values.Keys)
            types.UnionWith(source._values.Keys)
            For Each settingType As SettingValueTypes In types
                If source._values.ContainsKey(settingType) <> _values.ContainsKey(settingType) OrElse source._SettingsData(settingType, True) <> _SettingsData(settingType, True) Then
                    Write(node, settingType.ToString(), source._SettingsData(settingType, True))
                End If
            Next
            If node.Attributes.Count + node.ChildNodes.Count = 0 Then Return node
            If source._values.ContainsKey(SettingValueTypes.ModelNumber) Then Write(node, modSharedFunctions.ModelNumberAttribName, source._SettingsData(SettingValueTypes.ModelNumber, True))
            Write(node, ExpiryName, source._expirationDate)
            Return node
        End Function

        Private ReadOnly Property ElementLayout As Boolean
            Get
                Return XMLFormat = FxBXMLFormat.fbxErrorString
            End Get
        End Property

        Private ReadOnly Property ExpiryName As String
            Get
                Return If(ElementLayout, modSharedFunctions.ExpiryNodeName, modSharedFunctions.ExpiryAttribName)
            End Get
        End Property

        Private Function NewNode(doc As XmlDocument) As XmlNode
            Return modSharedFunctions.CreateXMLNode(doc, If(ElementLayout, modSharedFunctions.ModelNodeName, modSharedFunctions.ModelAttribNodeName))
        End Function

        Private Sub Write(node As XmlNode, name As String, value As Object)
            If ElementLayout Then
                modSharedFunctions.AppendXmlNode(node, name, value)
            Else
                modSharedFunctions.SetXmlAttribute(node, name, value)
            End If
        End Sub

    End Class

End Namespace
