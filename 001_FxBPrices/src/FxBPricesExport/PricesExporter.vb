' Keeps one company's price settings, one entry per maturity day, plus a few header values, and
' converts them to and from XML in two layouts: an attribute layout and an element layout chosen
' by _xmlFormat. ImportXml and ParseNode fill the header fields and the _settings list.
' BuildXmlNode writes them back out, and ExportToXml writes the difference against another
' exporter. SettingsVersion turns changes in the stored periods' own Version numbers into one
' rolling counter. GetOrCreateChild caches a derived exporter that is rebuilt when those versions
' drift. Access to _settings is guarded by its SyncRoot, and every stored value is expected to be
' a CPricesSettings because several members cast to it.
Namespace FxBPricesExport
Partial Friend Class PricesExporter
    Implements IDisposable
    ''' <summary>
    ''' Header values are filled by ParseNode from either layout and written back by BuildXmlNode,
    ''' which leaves out a zero format code and empty title or text.
    ''' </summary>
    Friend _formatCode As Short
    Friend _title As String
    ''' <summary>
    ''' When set, BuildXmlNode leaves out the numeric header values and also pushes this flag into
    ''' each period before building its node.
    ''' </summary>
    Friend _onlyExportGids As Boolean
    Friend _text As String
    ''' <summary>
    ''' Selects the output layout. fbxErrorString gives the element layout, and any other value
    ''' gives the attribute layout.
    ''' </summary>
    Friend _xmlFormat As FxBPricesInterfaces.FxBXMLFormat


    ''' <summary>
    ''' Rolling counter returned by SettingsVersion. It starts at Integer.MinValue, so the first
    ''' detected change makes it MinValue + 1.
    ''' </summary>
    Private _version As Integer = Integer.MinValue
    ''' <summary>
    ''' Last Version seen for each maturity day, compared against the live settings on every read of
    ''' SettingsVersion.
    ''' </summary>
    Private _savedVersions As New Generic.SortedList(Of Date, Integer)
    ''' <summary>
    ''' Keys are always whole days, because every write goes through a .Date key. Values are cast to
    ''' CPricesSettings in several places, so other IPricesSettings implementations would fail those
    ''' casts.
    ''' </summary>
    Private _settings As Generic.SortedList(Of Date, FxBPricesInterfaces.IPricesSettings)
    Private _values As New Generic.SortedList(Of Byte, Double)
    Private _companyPrices As FxBPricesInterfaces.ICompanyPrices
    Private _calendar As FxBPricesInterfaces.IFXCalendar
    ''' <summary>
    ''' Cached derived exporter. GetOrCreateChild discards it when any period here no longer matches
    ''' it by key and Version.
    ''' </summary>
    Private _child As PricesExporter
    Private _symbol As FxBPricesInterfaces.ISymbol
    Private _disposed As Boolean = False

    ''' <summary>
    ''' The reference is stored without copying. When oCompanyPrices is Nothing, _calendar stays
    ''' Nothing and Settings(String) cannot resolve a period.
    ''' </summary>
    Public Sub New(ByRef oCompanyPrices As FxBPricesInterfaces.ICompanyPrices)
        _companyPrices = oCompanyPrices
        If oCompanyPrices IsNot Nothing Then
            _calendar = oCompanyPrices.Calendar
        End If
        _settings = New Generic.SortedList(Of Date, FxBPricesInterfaces.IPricesSettings)
        ' Sets title and text to empty strings, so the .Length checks in BuildXmlNode never meet
        ' Nothing.
        ResetValues()
    End Sub

    ''' <summary>
    ''' The company prices' symbol takes priority. _symbol is used only when no company prices were
    ''' given.
    ''' </summary>
    Private ReadOnly Property Symbol() As FxBPricesInterfaces.ISymbol
        Get
            If _companyPrices IsNot Nothing Then
                Return _companyPrices.Symbol
            End If
            Return _symbol
        End Get
    End Property
    ''' <summary>
    ''' Reading this property has a side effect. Any period whose date is new, or whose Version
    ''' differs from the stored one, updates _savedVersions. The counter then moves by one per read,
    ''' however many periods changed. For example, if two periods changed since the last read, the
    ''' value rises by exactly 1. A second read with no changes returns the same value.
    ''' </summary>
    Friend ReadOnly Property SettingsVersion() As Integer
        Get
            Dim bRet As Boolean = False
            For Each oCurrent As Generic.KeyValuePair(Of Date, FxBPricesInterfaces.IPricesSettings) In _settings
                Dim nLastVersion As Integer = CType(oCurrent.Value, FxBPrices.CPricesSettings).Version
                If Not _savedVersions.ContainsKey(oCurrent.Key) OrElse _savedVersions.Item(oCurrent.Key) <> nLastVersion Then
                    bRet = True
                    _savedVersions.Item(oCurrent.Key) = nLastVersion
                End If
            Next
            ' Trims unused capacity. For example, 3 entries in a list with capacity 4 leave
            ' capacity 3.
            If (_savedVersions.Capacity > _savedVersions.Count) Then
                _savedVersions.Capacity = _savedVersions.Count
            End If
            If bRet Then
                IncrementVersion()
            End If
            Return _version
        End Get
    End Property
    ''' <summary>
    ''' Wraps instead of overflowing. At Integer.MaxValue the next value is Integer.MinValue, so
    ''' callers should compare versions for equality only, not order.
    ''' </summary>
    Private Sub IncrementVersion()
        If (_version = Integer.MaxValue) Then
            _version = Integer.MinValue
        Else
            _version += 1
        End If
    End Sub
    ''' <summary>
    ''' The cached child is kept only if every period here has an entry under the same day in the
    ''' child with an equal Version. Extra periods held only by the child are not checked. With no
    ''' periods here, an existing child is always kept. The argument e is used only when a new child
    ''' has to be built; on reuse it is ignored.
    ''' </summary>
    Friend Function GetOrCreateChild(ByRef e As FxBPricesInterfaces.ICompanySettings) As PricesExporter
        If (_child IsNot Nothing) Then
            Dim bRet As Boolean = True
            For Each oCurrent As Generic.KeyValuePair(Of Date, FxBPricesInterfaces.IPricesSettings) In _settings
                ' Each iteration overwrites bRet, so the loop relies on Exit For at the first
                ' mismatch rather than on the final value.
                bRet = _
                    (_child._settings.ContainsKey(oCurrent.Key) AndAlso CType(_child._settings(oCurrent.Key), FxBPrices.CPricesSettings).Version = CType(oCurrent.Value, FxBPrices.CPricesSettings).Version)
                If (Not bRet) Then
                    _child = Nothing
                    Exit For
                End If
            Next
        End If
        If (_child Is Nothing) Then
            ' The new child is built through the two-argument constructor and replaces the
            ' discarded one.
            _child = New PricesExporter(Me, e)
        End If
        Return _child
    End Function
    ''' <summary>
    ''' Returns the live list itself, not a copy. Callers that enumerate it bypass the SyncRoot lock
    ''' used by the indexers.
    ''' </summary>
    Friend ReadOnly Property SettingsCollection() As Generic.SortedList(Of Date, FxBPricesInterfaces.IPricesSettings)
        Get
            Return _settings
        End Get
    End Property
    ''' <summary>
    ''' The key is cut to its .Date, so two values on the same day with different times address the
    ''' same period. The getter returns Nothing when that day is not stored.
    ''' </summary>
    Default Friend Property Settings(ByVal dMaturity As Date) As FxBPricesInterfaces.IPricesSettings
        Get
            Dim oRet As FxBPricesInterfaces.IPricesSettings = Nothing
            SyncLock DirectCast(_settings, ICollection).SyncRoot
                _settings.TryGetValue(dMaturity.Date, oRet)
            End SyncLock
            Return oRet
        End Get
        Set(ByVal value As FxBPricesInterfaces.IPricesSettings)
            SyncLock DirectCast(_settings, ICollection).SyncRoot
                ' Item replaces any existing period for the day. Assigning Nothing stores a
                ' Nothing value rather than removing the key.
                _settings.Item(dMaturity.Date) = value
                If (_settings.Capacity > _settings.Count) Then
                    _settings.Capacity = _settings.Count
                End If
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Maps a period string to a maturity day through the calendar, then looks that day up. It
    ''' returns Nothing when no period matches or when the checks below fail.
    ''' </summary>
    Default Friend ReadOnly Property Settings(ByVal sPeriod As String) As FxBPricesInterfaces.IPricesSettings
        Get
            Dim oRet As FxBPricesInterfaces.IPricesSettings = Nothing
            SyncLock DirectCast(_settings, ICollection).SyncRoot
                ' The entry date is taken from the first period by key order. At least one period
                ' must be stored, because First throws on an empty sequence.
                Dim oKP As Generic.KeyValuePair(Of Date, FxBPricesInterfaces.IPricesSettings) = _settings.First
                Dim dEntry As Date = oKP.Value.EntryDate
                oKP = _settings.First
                ' A zero expiry setting on the first period yields Nothing, unless the period
                ' string ends in "S". Returning from inside SyncLock still releases the lock.
                If (oKP.Value.SettingsData(FxBPricesInterfaces.SettingValueTypes.EXP_Expiry) = 0.0R) And Not sPeriod.EndsWith("S") Then
                    Return Nothing
                End If
                ' The entry date must be later than the fixed cutoff literal; otherwise the result
                ' stays Nothing.
                If (dEntry > #1/1/2013#) Then
                    Dim oSymbol As FxBPricesInterfaces.ISymbol = Symbol
                    ' Needs _calendar, which is set only when the constructor received company
                    ' prices, and a symbol from the Symbol property.
                    Dim dMat As Date = _calendar.ExpiryDate(dEntry, sPeriod, oSymbol.CCY1, oSymbol.CCY2)
                    If (dMat > #1/1/2013#) Then
                        ' Goes through the Date indexer, which locks the same SyncRoot again.
                        ' Monitor locks are re-entrant on one thread, so this does not deadlock.
                        oRet = Me(dMat)
                    End If
                End If
            End SyncLock
            Return oRet
        End Get
    End Property
    ''' <summary>
    ''' Only the three header fields are reset. Data values and stored periods are left as they are.
    ''' </summary>
    Private Sub ResetValues()
        _formatCode = 0
        _title = ""
        _text = ""

    End Sub
    ''' <summary>
    ''' Parses a string and hands its root element to ParseNode. An empty string passes Nothing,
    ''' which still triggers the bFromDB reset before ParseNode returns. A Nothing string fails at
    ''' .Length.
    ''' </summary>
    Friend Sub ImportXml(ByVal sXML As String, ByVal bFromDB As Boolean)
        Dim oDoc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode = Nothing
        If (sXML.Length > 0) Then
            ' Clearing the resolver stops LoadXml from fetching external DTDs or entities
            ' referenced by the input.
            oDoc.XmlResolver = Nothing
            oDoc.LoadXml(sXML)
            ' The root element is taken, after any leading XML declaration or comment.
            oNode = oDoc.DocumentElement
        End If
        ParseNode(oNode, bFromDB)
    End Sub
    ''' <summary>
    ''' Reads either of two layouts. If the root is named CompanySettingsAttribNodeName, the values
    ''' are attributes; any other root name is read as the element layout. The reset on bFromDB
    ''' clears only format code, title and text; stored periods are not cleared. Unrecognised
    ''' attributes and elements are ignored.
    ''' </summary>
    Friend Sub ParseNode(ByRef oPrices As Xml.XmlNode, ByVal bFromDB As Boolean)
        ' The reset comes before the Nothing check, so a database load with no XML still clears
        ' the header fields.
        If bFromDB Then
            ResetValues()
        End If
        If (oPrices Is Nothing) Then
            Return
        End If
        If (oPrices.Name = FxBPrices.modSharedFunctions.CompanySettingsAttribNodeName) Then
            ' Each recognised attribute name maps to one header field or data value. Numbers fall
            ' back to 0 when ParseXmlDouble cannot read them.
            For Each oA As Xml.XmlAttribute In oPrices.Attributes
                Dim sAttr As String = oA.Name
                Select Case sAttr
                    Case FxBPrices.modSharedFunctions.FormatCodeAttribName
                        _formatCode = FxBPrices.modSharedFunctions.ParseXmlShort(oA.Value)
                    Case FxBPrices.modSharedFunctions.TitleAttribName
                        _title = oA.Value
                    Case FxBPrices.modSharedFunctions.TextAttribName
                        _text = oA.Value
                    Case FxBPrices.modSharedFunctions.AskQtyAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eAskQty, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.RateOldAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eRateOld, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.RateAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eRate, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.SwapPriceAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSwapPrice, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.MSFactorAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eMSFactor, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.BidCorrectionAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrection, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.SpreadFactorAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadFactor, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.Spread10MMAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSpread10MM, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.SpreadCorrectionAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadCorrection, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                    Case FxBPrices.modSharedFunctions.BidCorrectionOldAttribName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrectionOld, FxBPrices.modSharedFunctions.ParseXmlDouble(oA.Value, 0))
                End Select
            Next
            For Each oNod As Xml.XmlNode In oPrices.ChildNodes
                ' Each period child carries its expiry as an attribute. The time part is dropped
                ' so the key matches the indexer's day keys.
                If (oNod.Name = FxBPrices.modSharedFunctions.ModelAttribNodeName) Then
                    Dim dExpiryDate As Date = FxBPrices.modSharedFunctions.ParseXmlDate(CStr(FxBPrices.modSharedFunctions.GetXmlAttribute(oNod, FxBPrices.modSharedFunctions.ExpiryAttribName)))
                    Dim dDate As Date = dExpiryDate.Date
                    Dim oDelete As Xml.XmlAttribute = oNod.Attributes(FxBPrices.modSharedFunctions.DeleteAttribName)
                    ' Only a delete attribute that is present with an empty value removes the day.
                    ' A non-empty value falls through and the node is imported like any other.
                    If (oDelete IsNot Nothing) AndAlso (oDelete.Value = "") Then
                        SyncLock DirectCast(_settings, ICollection).SyncRoot
                            _settings.Remove(dDate)
                        End SyncLock
                    ElseIf bFromDB Then
                        ' A database load always replaces the day with a fresh settings object. It
                        ' is stored before ReadPeriodNode fills it, so a later node for the same
                        ' day replaces it again.
                        Dim oNew As New FxBPrices.CPricesSettings(_companyPrices, _calendar)
                        Me(dDate) = oNew
                        oNew.ReadPeriodNode(oNod, bFromDB)
                    Else
                        ' Outside a database load the node is merged into the existing period for
                        ' that day, or into a new one when none exists, and the result is written
                        ' back.
                        Dim oChild As FxBPricesInterfaces.IPricesSettings = Me(dDate)
                        If (oChild Is Nothing) Then
                            oChild = New FxBPrices.CPricesSettings(_companyPrices, _calendar)
                        End If
                        oChild.ImportXmlMerge(oNod.OuterXml)
                        SyncLock DirectCast(_settings, ICollection).SyncRoot
                            _settings.Item(dDate) = oChild
                        End SyncLock
                    End If
                End If
            Next
            ' Capacity is trimmed once after all periods are processed, because direct Item writes
            ' and Remove do not trim.
            If (_settings.Capacity > _settings.Count) Then
                _settings.Capacity = _settings.Count
            End If
        Else
            ' Element layout: header values come from child element text. Unknown element names
            ' are skipped.
            For Each oNode As Xml.XmlNode In oPrices.ChildNodes
                Dim sNod As String = oNode.Name
                Select Case sNod
                    Case FxBPrices.modSharedFunctions.FormatCodeNodeName
                        _formatCode = FxBPrices.modSharedFunctions.ParseXmlShort(oNode.InnerText)
                    Case FxBPrices.modSharedFunctions.TitleNodeName
                        _title = oNode.InnerText
                    Case FxBPrices.modSharedFunctions.TextNodeName
                        _text = oNode.InnerText
                    Case FxBPrices.modSharedFunctions.AskQtyNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eAskQty, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.RateOldNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eRateOld, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.RateNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eRate, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.SwapPriceNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSwapPrice, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.MSFactorNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eMSFactor, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.BidCorrectionNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrection, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.SpreadFactorNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadFactor, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.Spread10MMNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSpread10MM, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.SpreadCorrectionNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadCorrection, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.BidCorrectionOldNodeName
                        SetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrectionOld, FxBPrices.modSharedFunctions.ParseXmlDouble(oNode.InnerText, 0))
                    Case FxBPrices.modSharedFunctions.ModelNodeName
                        ' A period element without an expiry child is ignored completely,
                        ' including any delete marker on it.
                        Dim oExpiryNode As Xml.XmlNode = oNode.SelectSingleNode(FxBPrices.modSharedFunctions.ExpiryNodeName)
                        If (oExpiryNode IsNot Nothing) Then
                            Dim dExpiryDate As Date = FxBPrices.modSharedFunctions.ParseXmlDate(oExpiryNode.InnerText)
                            Dim dDate As Date = dExpiryDate.Date
                            Dim oDelete As Xml.XmlAttribute = oNode.Attributes(FxBPrices.modSharedFunctions.ModelNodeDeleteAttribName)
                            ' Same removal rule as the attribute layout, but the marker is read
                            ' from ModelNodeDeleteAttribName.
                            If (oDelete IsNot Nothing) AndAlso (oDelete.Value = "") Then
                                SyncLock DirectCast(_settings, ICollection).SyncRoot
                                    _settings.Remove(dDate)
                                End SyncLock
                            ElseIf bFromDB Then
                                Dim oNew As New FxBPrices.CPricesSettings(_companyPrices, _calendar)
                                Me(dDate) = oNew
                                oNew.ReadPeriodNode(oNode, bFromDB)
                            Else
                                Dim oChild As FxBPricesInterfaces.IPricesSettings = Me(dDate)
                                If (oChild Is Nothing) Then
                                    oChild = New FxBPrices.CPricesSettings(_companyPrices, _calendar)
                                End If
                                oChild.ImportXmlMerge(oNode.OuterXml)
                                SyncLock DirectCast(_settings, ICollection).SyncRoot
                                    ' This branch stores through the indexer, which trims capacity
                                    ' and locks SyncRoot again inside the outer lock; the
                                    ' re-entrant lock allows this.
                                    Me(dDate) = oChild
                                End SyncLock
                            End If
                        End If
                End Select
            Next
            If (_settings.Capacity > _settings.Count) Then
                _settings.Capacity = _settings.Count
            End If
        End If
    End Sub
    ''' <summary>
    ''' fbxErrorString selects the root CompanySettingsNodeName and writes values as child
    ''' elements. Every other format uses root CompanySettingsAttribNodeName with attributes,
    ''' matching the two branches of ParseNode. A zero format code, zero numbers and empty strings
    ''' are left out, so a reader cannot tell zero from absent.
    ''' </summary>
    Friend Function BuildXmlNode(ByRef oXMLDoc As Xml.XmlDocument, Optional ByVal bForceAllDates As Boolean = False) As Xml.XmlNode
        Dim oRet As Xml.XmlNode
        ' The root name decides which ParseNode branch will read the result back: the attribute
        ' root for every format except fbxErrorString.
        If (Me._xmlFormat <> FxBPricesInterfaces.FxBXMLFormat.fbxErrorString) Then
            oRet = FxBPrices.modSharedFunctions.CreateXMLNode(oXMLDoc, FxBPrices.modSharedFunctions.CompanySettingsAttribNodeName)
        Else
            oRet = FxBPrices.modSharedFunctions.CreateXMLNode(oXMLDoc, FxBPrices.modSharedFunctions.CompanySettingsNodeName)
        End If
        If (Me._xmlFormat <> FxBPricesInterfaces.FxBXMLFormat.fbxErrorString) Then
            If (Me._formatCode <> 0) Then
                FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.FormatCodeAttribName, Me._formatCode)
            End If
            If (_title.Length > 0) Then
                FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.TitleAttribName, _title)
            End If
            If (_text.Length > 0) Then
                FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.TextAttribName, _text)
            End If
            ' With GIDs-only export, format code, title and text are still written; only the
            ' numeric values are skipped.
            If Not (Me._onlyExportGids) Then
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eAskQty) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.AskQtyAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eAskQty))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRateOld) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.RateOldAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRateOld))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRate) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.RateAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRate))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSwapPrice) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.SwapPriceAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSwapPrice))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eMSFactor) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.MSFactorAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eMSFactor))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrection) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.BidCorrectionAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrection))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadFactor) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.SpreadFactorAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadFactor))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpread10MM) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.Spread10MMAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpread10MM))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadCorrection) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.SpreadCorrectionAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadCorrection))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrectionOld) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.SetXmlAttribute(oRet, FxBPrices.modSharedFunctions.BidCorrectionOldAttribName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrectionOld))
                End If
            End If
        Else
            If (Me._formatCode <> 0) Then
                FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.FormatCodeNodeName, Me._formatCode)
            End If
            If (_title.Length > 0) Then
                FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.TitleNodeName, _title)
            End If
            If (_text.Length > 0) Then
                FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.TextNodeName, _text)
            End If
            ' Same rule in the element layout: a value of exactly 0.0 is treated as absent and not
            ' written.
            If Not (Me._onlyExportGids) Then
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eAskQty) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.AskQtyNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eAskQty))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRateOld) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.RateOldNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRateOld))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRate) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.RateNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eRate))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSwapPrice) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.SwapPriceNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSwapPrice))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eMSFactor) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.MSFactorNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eMSFactor))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrection) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.BidCorrectionNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrection))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadFactor) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.SpreadFactorNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadFactor))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpread10MM) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.Spread10MMNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpread10MM))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadCorrection) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.SpreadCorrectionNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eSpreadCorrection))
                End If
                If (Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrectionOld) <> 0.0R) Then
                    FxBPrices.modSharedFunctions.AppendXmlNode(oRet, FxBPrices.modSharedFunctions.BidCorrectionOldNodeName, Me.GetDataValue(FxBPricesInterfaces.SAMDataValues.eBidCorrectionOld))
                End If
            End If
        End If
        SyncLock DirectCast(_settings, ICollection).SyncRoot
            ' Each period receives this exporter's format and GIDs flag before its node is built.
            ' This changes those periods' own settings, which persist after this call.
            For Each oP As FxBPricesInterfaces.IPricesSettings In _settings.Values
                oP.OnlyExportGIDs = Me._onlyExportGids
                oP.XMLFormat = Me._xmlFormat
                Dim oCP As FxBPrices.CPricesSettings = CType(oP, FxBPrices.CPricesSettings)
                Dim oNode As Xml.XmlNode
                ' bForceAllDates picks BuildPeriodNodeWithExpiry; otherwise
                ' BuildPeriodNode is used.
                If bForceAllDates Then
                    oNode = oCP.BuildPeriodNodeWithExpiry(oXMLDoc)
                Else
                    oNode = oCP.BuildPeriodNode(oXMLDoc)
                End If
                ' Periods that produce neither children nor attributes are skipped.
                If (oNode.ChildNodes.Count > 0) Or (oNode.Attributes.Count > 0) Then
                    ' The expiry is added, and the node appended, only when no expiry child
                    ' element exists yet. A period node that already has one is not appended to
                    ' the result.
                    If (oNode.SelectSingleNode(FxBPrices.modSharedFunctions.ExpiryNodeName) Is Nothing) Then
                        If (Me._xmlFormat = FxBPricesInterfaces.FxBXMLFormat.fbxErrorString) Then
                            Dim oExpiryNode As Xml.XmlNode = oNode.OwnerDocument.ImportNode(FxBPrices.modSharedFunctions.CreateXMLNode(oXMLDoc, FxBPrices.modSharedFunctions.ExpiryNodeName), True)
                            ' CStr formats the date with the current culture. The attribute branch
                            ' passes the Date to SetXmlAttribute, which does its own formatting.
                            oExpiryNode.InnerText = CStr(oP.ExpirationDate)
                            oNode.AppendChild(oExpiryNode)
                        Else
                            FxBPrices.modSharedFunctions.SetXmlAttribute(oNode, FxBPrices.modSharedFunctions.ExpiryAttribName, oP.ExpirationDate)
                        End If
                        ' A zero expiry-days setting adds the expiry month, under the attribute
                        ' name that matches the active layout.
                        If (oCP._SettingsData(FxBPricesInterfaces.SettingValueTypes.EXP_ExpiryDays, True) = 0.0R) Then
                            If (Me._xmlFormat = FxBPricesInterfaces.FxBXMLFormat.fbxErrorString) Then
                                FxBPrices.modSharedFunctions.SetXmlAttribute(oNode, FxBPrices.modSharedFunctions.ModelNodeExpiryMonthAttribName, oP.ExpirationDate.Month)
                            Else
                                FxBPrices.modSharedFunctions.SetXmlAttribute(oNode, FxBPrices.modSharedFunctions.ExpiryMonthAttribName, oP.ExpirationDate.Month)
                            End If
                        End If
                        ' Appending works because oNode was built in oXMLDoc, the same document
                        ' that owns oRet.
                        oRet.AppendChild(oNode)
                    End If
                End If
            Next
        End SyncLock
        Return oRet
    End Function
    ''' <summary>
    ''' Builds a difference export between this exporter and e. Periods found only in e are written
    ''' in full, periods found only here get a deletion marker, and periods in both get the node
    ''' from BuildDiffNode.
    ''' </summary>
    Friend Function ExportToXml(ByRef e As PricesExporter) As Xml.XmlNode
        Dim oRet As New Xml.XmlDocument
        Dim oTmp As New Xml.XmlDocument

        Dim oOtherTmp As New Xml.XmlDocument
        ' e's format is switched to this exporter's format for the build, so both header nodes use
        ' the same layout and BuildHeaderDiffNode compares like with like. It is restored right
        ' after.
        Dim oFormat As FxBPricesInterfaces.FxBXMLFormat = e._xmlFormat
        e._xmlFormat = Me._xmlFormat
        ' Both sides are built with bForceAllDates True, so every period's node comes from
        ' BuildPeriodNodeWithExpiry.
        oTmp.AppendChild(Me.BuildXmlNode(oTmp, True))
        oOtherTmp.AppendChild(e.BuildXmlNode(oOtherTmp, True))
        ' The diff header becomes oRet's only child. oRet.ChildNodes(0) below is that root, and
        ' every period node is attached under it.
        oRet.AppendChild(oRet.ImportNode(FxBPrices.modSharedFunctions.BuildHeaderDiffNode(oTmp, oOtherTmp), True))
        e._xmlFormat = oFormat

        Dim oOtherSettings As Generic.SortedList(Of Date, FxBPricesInterfaces.IPricesSettings) = e.SettingsCollection

        SyncLock DirectCast(_settings, ICollection).SyncRoot
            For Each oP As FxBPricesInterfaces.IPricesSettings In _settings.Values
                oP.XMLFormat = Me._xmlFormat
                ' Matching is by the day of ExpirationDate, so it assumes each period is stored
                ' under its own expiry day.
                If (oOtherSettings.ContainsKey(oP.ExpirationDate.Date)) Then
                    Dim oOtherP As FxBPricesInterfaces.IPricesSettings = e(oP.ExpirationDate)
                    If (oOtherP IsNot Nothing) Then
                        ' The diff node from BuildDiffNode is added only when it has children or
                        ' attributes. Periods with no difference contribute nothing.
                        Dim oPeriodNode As Xml.XmlNode = CType(oP, FxBPrices.CPricesSettings).BuildDiffNode(oOtherP)
                        If ((oPeriodNode.ChildNodes.Count > 0) Or (oPeriodNode.Attributes.Count > 0)) Then
                            If (CType(oP, FxBPrices.CPricesSettings)._SettingsData(FxBPricesInterfaces.SettingValueTypes.EXP_ExpiryDays, True) = 0.0R) Then
                                If (Me._xmlFormat = FxBPricesInterfaces.FxBXMLFormat.fbxErrorString) Then
                                    FxBPrices.modSharedFunctions.SetXmlAttribute(oPeriodNode, FxBPrices.modSharedFunctions.ModelNodeExpiryMonthAttribName, oP.ExpirationDate.Month)
                                Else
                                    FxBPrices.modSharedFunctions.SetXmlAttribute(oPeriodNode, FxBPrices.modSharedFunctions.ExpiryMonthAttribName, oP.ExpirationDate.Month)
                                End If
                            End If
                            ' ImportNode is needed because the diff node belongs to another
                            ' document, and XmlDocument refuses to append foreign nodes.
                            oRet.ChildNodes(0).AppendChild(oRet.ImportNode(oPeriodNode, True))
                        End If
                    End If
                Else
                    Dim oPeriodsRoot As Xml.XmlNode
                    ' The deletion marker is built in the layout ParseNode reads back. The element
                    ' layout puts the expiry as a child element and uses
                    ' ModelNodeDeleteAttribName; the attribute layout uses ExpiryAttribName and
                    ' DeleteAttribName.
                    If (Me._xmlFormat = FxBPricesInterfaces.FxBXMLFormat.fbxErrorString) Then
                        oPeriodsRoot = FxBPrices.modSharedFunctions.CreateXMLNode(oRet, FxBPrices.modSharedFunctions.ModelNodeName)
                        FxBPrices.modSharedFunctions.AppendXmlNode(oPeriodsRoot, FxBPrices.modSharedFunctions.ExpiryNodeName, FxBPrices.modSharedFunctions.FormatXmlDate(oP.ExpirationDate))
                        FxBPrices.modSharedFunctions.SetXmlAttribute(oPeriodsRoot, FxBPrices.modSharedFunctions.ModelNodeDeleteAttribName, "")
                    Else
                        oPeriodsRoot = FxBPrices.modSharedFunctions.CreateXMLNode(oRet, FxBPrices.modSharedFunctions.ModelAttribNodeName)
                        FxBPrices.modSharedFunctions.SetXmlAttribute(oPeriodsRoot, FxBPrices.modSharedFunctions.ExpiryAttribName, FxBPrices.modSharedFunctions.FormatXmlDate(oP.ExpirationDate))
                        ' The empty value is what ParseNode treats as a removal, in either layout.
                        FxBPrices.modSharedFunctions.SetXmlAttribute(oPeriodsRoot, FxBPrices.modSharedFunctions.DeleteAttribName, "")
                    End If
                    oRet.ChildNodes(0).AppendChild(oRet.ImportNode(oPeriodsRoot, True))
                End If
            Next
        End SyncLock

        ' Here a full node is built with BuildPeriodNode, and no month attribute is
        ' added.
        For Each oOtherP As FxBPricesInterfaces.IPricesSettings In oOtherSettings.Values
            ' Periods present only in e are added in full. This loop runs outside the lock on this
            ' exporter's SyncRoot.
            If Not (_settings.ContainsKey(oOtherP.ExpirationDate.Date)) Then
                oRet.ChildNodes(0).AppendChild(oRet.ImportNode(CType(oOtherP, FxBPrices.CPricesSettings).BuildPeriodNode(oRet), True))
            End If
        Next
        ' The returned node still belongs to the local document oRet, so a caller must import it
        ' before appending it elsewhere.
        Return oRet.ChildNodes(0)
    End Function
    ''' <summary>
    ''' The company prices reference is dropped only on the first call. Later calls only set the
    ''' flag again.
    ''' </summary>
    Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
        If Not (Me._disposed) Then
            Me._companyPrices = Nothing
        End If
        Me._disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases through the shared routine and suppresses finalization. Calling Dispose twice
        ' has no further effect because of the _disposed guard.
        Me.ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub


End Class
End Namespace
