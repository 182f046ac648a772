' Holds bridge trader configuration rows loaded from XML and works out, for a person, symbol,
' category and tag, which row's value applies at a given moment. CConfigurationData.ReadXml parses
' either a nested tag/account layout or a flat row layout. Each row goes through AddRow into a
' CRowStore keyed by category, tag and a CRowKey of person, symbol ID and validity text.
' GetConfigurationValue scans the rows of one category and tag. It keeps the best row per priority
' slot using GetValidRange and IsPreferred, then returns the highest-ranked one. LoadXml builds
' new data outside the lock and swaps it in, with an empty result cache, under m_lock; the typed
' getters all end in GetConfigurationValue.
Imports FxBPrices
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Web

''' <summary>
''' Represents bridge trader configuration
''' </summary>
''' <remarks></remarks>
Partial Public Class CConfiguration
    Implements IConfiguration

    ''' <summary>
    ''' Configuration rows read from XML
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class CConfigurationData

        ''' <summary>
        ''' Maps each category seen by AddRow to the set of tag keys filed under it, and
        ''' GetRows(tag) uses these keys to visit every category. The set's key equality looks only
        ''' at the tag text, not the flags.
        ''' </summary>
        Private ReadOnly m_symbolTags As New Generic.Dictionary(Of String, _
            Generic.HashSet(Of CTagKey))()
        ''' <summary>
        ''' Primary store: category, then tag, then CRowKey to row. A later row with the same
        ''' category, tag, person, symbol ID and validity text replaces the earlier one. A row whose
        ''' value is Nothing removes the matching entry instead of being stored.
        ''' </summary>
        Private ReadOnly m_rows As New CRowStore
        ''' <summary>
        ''' Groups rows by category and tag, but AddRow fills it only with rows that have no value;
        ''' the key's equality ignores the flags.
        ''' </summary>
        Private ReadOnly m_rowsByKey As New Generic.Dictionary(Of CRowGroupKey, _
            Generic.List(Of CConfigurationRow))
        ''' <summary>
        ''' Highest entry date passed to AddRow. It only moves forward from this starting value, so
        ''' rows dated earlier leave it unchanged.
        ''' </summary>
        Private m_maxEntryDate As Date = #1/1/2000#

        ''' <summary>
        ''' Returns max date of data in this collection
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MaxEntryDate() As Date
            Get
                Return m_maxEntryDate
            End Get
        End Property

        ''' <summary>
        ''' Reads the whole document from the current position and accepts two layouts. In the
        ''' first, rowconfigtags elements hold rowconfigtag groups whose rowconfig children carry
        ''' their fields as personaccount attributes. In the second, standalone rowconfig elements
        ''' carry their fields as child elements. Elements with other names are passed over by the
        ''' outer Read loop. Any failure while handling an element, including a bad number or date,
        ''' is rethrown wrapped.
        ''' </summary>
        Public Sub ReadXml(ByVal s As Xml.XmlReader)
            Dim elementName As String

            ' Skips a declaration, whitespace and comments so the first IsStartElement test sees
            ' the root element.
            s.MoveToContent()

            ' Do...Loop While tests after the body, so the element the reader already sits on is
            ' examined before the first Read advances it.
            Do
                If s.IsStartElement() Then
                    Try
                        elementName = s.Name
                        Select Case elementName
                            Case "rowconfigtags"
                                ' Rows in a group without a rowcategory attribute are filed under
                                ' the category "default".
                                Dim category As String = "default"
                                If s.MoveToAttribute("rowcategory") Then
                                    category = s.Value.Trim
                                    ' Returns from the attribute to the element so that
                                    ' ReadSubtree below starts at the element itself.
                                    s.MoveToElement()
                                End If

                                ' The subtree reader is limited to this element and its
                                ' descendants, so the inner loop stops at the matching end tag.
                                Dim tagsReader As Xml.XmlReader = s.ReadSubtree
                                Do While tagsReader.Read()
                                    If tagsReader.IsStartElement() AndAlso tagsReader.Name = "rowconfigtag" Then
                                        Dim tag As String = ""
                                        ' Tag and flags apply to every rowconfig nested in this
                                        ' rowconfigtag; a group with no rowtag attribute gives an
                                        ' empty tag string.
                                        Dim flags As RowFlags = RowFlags.None

                                        Do While tagsReader.MoveToNextAttribute()
                                            Dim tagAttributeValue As String = s.Value.Trim
                                            Dim tagAttributeName As String = s.Name
                                            If tagAttributeName = "rowtag" Then
                                                tag = tagAttributeValue
                                            ElseIf tagAttributeName = "rowindex" Then
                                                ' rowindex is an integer cast straight to RowFlags,
                                                ' so 1 sets PreferNonNullSymbol and 0 sets none.
                                                ' Non-numeric text throws, and the whole load fails
                                                ' through the outer Catch.
                                                flags = CType(CInt(tagAttributeValue), RowFlags)
                                            End If
                                        Loop

                                        ' Back on the element before taking the nested subtree of
                                        ' rowconfig elements.
                                        tagsReader.MoveToElement()
                                        Dim rowsReader As Xml.XmlReader = tagsReader.ReadSubtree
                                        Do While rowsReader.Read()
                                            If rowsReader.IsStartElement() AndAlso rowsReader.Name = "rowconfig" Then
                                                ' Defaults for one row. configValue stays Nothing
                                                ' when as_config_value is absent, which makes AddRow
                                                ' delete the matching entry rather than store one.
                                                Dim configValue As String = Nothing
                                                Dim person As Integer = 0
                                                Dim symbolID As Integer? = Nothing
                                                Dim symbolName As String = String.Empty
                                                ' Entry date used when no personaccount attribute
                                                ' gives ac_data_date.
                                                Dim entryDate As DateTime = #2/3/2000#
                                                Dim displayValue As String = Nothing
                                                Dim validStart As String = String.Empty
                                                Dim validEnd As String = String.Empty

                                                If rowsReader.MoveToAttribute("as_config_value") Then
                                                    configValue = s.Value.Trim
                                                    rowsReader.MoveToElement()
                                                End If

                                                ' The row's fields come from attributes of its
                                                ' personaccount children. If several children are
                                                ' present, later attributes overwrite earlier
                                                ' values, and the row is added once after all of
                                                ' them are read.
                                                Dim accountReader As Xml.XmlReader = rowsReader.ReadSubtree
                                                Do While accountReader.Read()
                                                    If accountReader.IsStartElement() AndAlso accountReader.Name = "personaccount" Then
                                                        Do While accountReader.MoveToNextAttribute()
                                                            Dim attributeValue As String = accountReader.Value.Trim
                                                            Dim attributeName As String = s.Name
                                                            Select Case attributeName
                                                                Case "as_person"
                                                                    ' CInt throws on non-numeric text, which aborts the
                                                                    ' load through the outer Catch.
                                                                    person = CInt(attributeValue)
                                                                Case "as_symbol_id"
                                                                    symbolID = modBridgeTraderHelper.ParseNullableInteger(attributeValue)
                                                                Case "as_symbol_name"
                                                                    symbolName = attributeValue
                                                                Case "ac_data_date"
                                                                    entryDate = CDate(attributeValue)
                                                                Case "as_config_value_display"
                                                                    displayValue = attributeValue
                                                                Case "as_valid_start"
                                                                    validStart = attributeValue
                                                                Case "as_valid_end"
                                                                    validEnd = attributeValue
                                                            End Select
                                                        Loop
                                                    End If
                                                Loop

                                                ' Called once per rowconfig, even when no
                                                ' personaccount child was found; in that case person
                                                ' 0 and no symbol are used.
                                                AddRow(category, tag, flags, configValue, person, symbolID, _
                                                    symbolName, entryDate, displayValue, validStart, validEnd)
                                            End If
                                        Loop
                                    End If
                                Loop

                            ' Flat layout: every field is a child element read with ReadString,
                            ' and category and tag stay Nothing when absent.
                            Case "rowconfig"
                                Dim rowCategory As String = Nothing
                                Dim rowTag As String = Nothing
                                Dim rowFlags As RowFlags = RowFlags.None
                                Dim rowValue As String = String.Empty
                                Dim rowPerson As Integer = 0
                                Dim rowSymbolID As Integer? = Nothing
                                Dim rowSymbolName As String = String.Empty
                                ' Nothing here is Date.MinValue, so a flat row without
                                ' rowconfigdate never raises MaxEntryDate.
                                Dim rowConfigDate As DateTime = Nothing
                                Dim rowValueDisplay As String = String.Empty

                                Dim readingConfiguration As Xml.XmlReader = s.ReadSubtree
                                Do While readingConfiguration.Read()
                                    If readingConfiguration.IsStartElement() Then
                                        Select Case readingConfiguration.Name
                                            Case "rowcategory"
                                                rowCategory = readingConfiguration.ReadString.Trim
                                            Case "rowtag"
                                                rowTag = readingConfiguration.ReadString.Trim
                                            Case "rowindex"
                                                ' Same integer-to-flag cast as the rowindex
                                                ' attribute of the nested layout.
                                                rowFlags = CType(CInt(readingConfiguration.ReadString.Trim), RowFlags)
                                            Case "rowvalue"
                                                ' Unlike category, tag and index, the value and name
                                                ' fields keep their surrounding whitespace in this
                                                ' layout.
                                                rowValue = readingConfiguration.ReadString
                                            Case "as_person"
                                                rowPerson = CInt(readingConfiguration.ReadString)
                                            Case "as_symbol_id"
                                                rowSymbolID = modBridgeTraderHelper.ParseNullableInteger(readingConfiguration.ReadString)
                                            Case "as_symbol_name"
                                                rowSymbolName = readingConfiguration.ReadString
                                            Case "rowconfigdate"
                                                rowConfigDate = CDate(readingConfiguration.ReadString)
                                            Case "rowvaluedisplay"
                                                rowValueDisplay = readingConfiguration.ReadString
                                        End Select
                                    End If
                                Loop

                                ' The flat layout has no validity terms, so both are passed as
                                ' Nothing and stored as empty strings by CConfigurationRow. A
                                ' missing rowcategory or rowtag reaches the store setter as
                                ' Nothing, which throws and is reported as invalid XML.
                                AddRow(rowCategory, rowTag, rowFlags, rowValue, rowPerson, rowSymbolID, _
                                    rowSymbolName, rowConfigDate, rowValueDisplay, Nothing, Nothing)
                        End Select
                    Catch e As Exception
                        ' Wraps the original exception so callers see one message, with the cause
                        ' kept as InnerException.
                        Throw New Exception("Invalid configuration XML format", e)
                    End Try
                End If
            Loop While s.Read()
        End Sub

        ''' <summary>
        ''' Builds one row and files it in up to three places. Value and display text are
        ''' HTML-decoded here, matching the HtmlEncode used by AppendTagXml when rows are written
        ''' out.
        ''' </summary>
        Private Sub AddRow( _
            ByVal category As String, ByVal tag As String, ByVal flags As RowFlags, _
            ByVal configValue As String, _
            ByVal person As Integer, ByVal symID As Integer?, ByVal symbolName As String, _
            ByVal configDate As DateTime, _
            ByVal configdisplayvalue As String, _
            ByVal configvalidstart As String, ByVal configvalidend As String)

            Dim conf As CConfigurationRow = _
                New CConfigurationRow( _
                    person, _
                    symID, _
                    symbolName, _
                    category, _
                    tag, _
                    flags, _
                    configDate, _
                    HttpUtility.HtmlDecode(configValue), HttpUtility.HtmlDecode(configdisplayvalue), _
                    configvalidstart, configvalidend)

            ' Goes through the two-key store setter, which takes person, symbol ID and validity
            ' from the row itself. A row whose configValue is Nothing removes the entry with that
            ' key.
            m_rows(category, tag) = conf
            ' Only value-less rows are recorded in m_rowsByKey.
            If conf.configValue Is Nothing Then
                modBridgeTraderHelper.AddToCollection(m_rowsByKey, _
                    New CRowGroupKey(category, tag, flags), conf)
            End If
            ' The category is registered even for value-less rows, so GetRows(tag) still looks in
            ' it.
            modBridgeTraderHelper.AddToCollection(m_symbolTags, category, New CTagKey(tag, flags))

            ' Keeps the maximum: equal or older dates return early, and newer ones replace the
            ' stored date.
            If configDate <= Me.m_maxEntryDate Then Return
            Me.m_maxEntryDate = configDate

        End Sub

        ''' <summary>
        ''' Returns the live dictionary of rows for a category and tag, keyed by CRowKey, or Nothing
        ''' when either is unknown; GetConfigurationValue iterates it directly.
        ''' </summary>
        Default Public ReadOnly Property Item( _
            ByVal category As String, _
            ByVal tag As String _
            ) As Generic.Dictionary(Of CRowKey, CConfigurationRow)
            Get
                Return m_rows.GetTagRows(category, tag)
            End Get
        End Property

        ''' <summary>
        ''' Collects rows for one tag across every registered category, in the order the category
        ''' keys are enumerated.
        ''' </summary>
        Public Function GetRows(ByVal tag As String) As Generic.List(Of CConfigurationRow)

            Dim result As New Generic.List(Of CConfigurationRow)
            For Each category As String In m_symbolTags.Keys
                result.AddRange(GetRows(category, tag))
            Next

            Return result
        End Function
        ''' <summary>
        ''' Returns a freshly built list, empty when the category or tag is unknown, so callers may
        ''' change it without affecting the store.
        ''' </summary>
        Public Function GetRows( _
            ByVal category As String, ByVal tag As String) As Generic.List(Of CConfigurationRow)

            Return m_rows.GetRows(category, tag)

        End Function
    End Class

    ''' <summary>
    ''' Holds rows either under a tag name or in a single untagged list, and writes them out as
    ''' rowconfigtag elements.
    ''' </summary>
    Private Class CTaggedRows

        ''' <summary>
        ''' Tag name to its rows; setting a tag to Nothing through Item removes the entry.
        ''' </summary>
        Private ReadOnly m_taggedRows As New Generic.Dictionary(Of String, Generic.List(Of CConfigurationRow))
        Private ReadOnly m_untaggedRows As New Generic.List(Of CConfigurationRow)

        ''' <summary>
        ''' Returns number of distinct configurations
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Count() As Integer
            Get
                ' Counts each tag as one configuration but each untagged row individually; for
                ' example, two tags plus three untagged rows give 5.
                Return m_taggedRows.Count + m_untaggedRows.Count
            End Get
        End Property

        ''' <summary>
        ''' A Nothing tag addresses the untagged list. Any other tag returns its list, or Nothing
        ''' when absent, without creating one.
        ''' </summary>
        Default Public Property Item( _
            ByVal tag As String) As Generic.List(Of CConfigurationRow)
            Get
                If tag Is Nothing Then
                    ' Return configuration not categorised by tag
                    Return m_untaggedRows
                Else
                    Dim symbolConfiguration As Generic.List(Of CConfigurationRow) = Nothing
                    m_taggedRows.TryGetValue(tag, symbolConfiguration)
                    Return symbolConfiguration
                End If
            End Get
            Set(ByVal Value As Generic.List(Of CConfigurationRow))
                ' The setter replaces rather than merges. The untagged list is cleared and
                ' refilled element by element from the given rows, while a tagged entry stores the
                ' given list object itself.
                If tag Is Nothing Then
                    ' Configuration is not categorised by tag
                    m_untaggedRows.Clear()
                    If Value Is Nothing Then
                        Return
                    Else
                        m_untaggedRows.AddRange(Value)
                    End If
                Else
                    ' Configuration is categorised by tag
                    If Value Is Nothing Then
                        ' Remove tag data
                        m_taggedRows.Remove(tag)
                        Return
                    Else
                        m_taggedRows(tag) = Value
                    End If
                End If

            End Set
        End Property

        ''' <summary>
        ''' Writes the untagged rows first, then one group per tag in dictionary order; groups with
        ''' no rows produce no element.
        ''' </summary>
        Public Sub AppendXml(ByVal oDoc As Xml.XmlDocument, ByRef parentNode As Xml.XmlNode)

            AppendTagXml(oDoc, parentNode, m_untaggedRows)

            For Each kvp As Generic.KeyValuePair(Of String, Generic.List(Of CConfigurationRow)) In m_taggedRows

                AppendTagXml(oDoc, parentNode, kvp.Key, kvp.Value)

            Next

        End Sub

        ''' <summary>
        ''' Overload for untagged rows: the group element is written without a rowtag attribute.
        ''' </summary>
        Private Shared Sub AppendTagXml(ByVal oDoc As Xml.XmlDocument, ByRef parentNode As Xml.XmlNode, ByVal Configurations As Generic.List(Of CConfigurationRow))
            AppendTagXml(oDoc, parentNode, Nothing, Configurations)
        End Sub
        Private Shared Sub AppendTagXml(ByVal oDoc As Xml.XmlDocument, ByRef parentNode As Xml.XmlNode, ByVal tag As String, ByVal configurations As Generic.List(Of CConfigurationRow))

            ' Empty lists are skipped so that no empty rowconfigtag element is written.
            If configurations.Count < 1 Then Return

            ' One rowconfigtag element per group, with one rowconfig child per row carrying the
            ' row's fields as attributes.
            Dim currChildNode As Xml.XmlNode = modBridgeTraderHelper.XMLAppendChildNode(oDoc, parentNode, "rowconfigtag")
            If Not tag Is Nothing Then
                modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildNode, "rowtag", HttpUtility.HtmlEncode(tag))
            End If
            For Each currConfig As CConfigurationRow In configurations
                Dim currChildSubNode As Xml.XmlNode = modBridgeTraderHelper.XMLAppendChildNode(oDoc, currChildNode, "rowconfig")

                modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                    "as_person", currConfig.personNumber)
                ' Optional fields are written only when set, so a row with no symbol ID or an
                ' empty symbol name gets no attribute for it.
                If currConfig.symID.HasValue Then _
                    modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                        "as_symbol_id", currConfig.symID)
                If Not String.IsNullOrEmpty(currConfig.symbolName) Then _
                    modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                        "as_symbol_name", currConfig.symbolName)
                modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                    "ac_data_date", currConfig.entryDate.ToString("yyyy-MM-dd"))
                ' The display attribute is written only when the row has a value and the display
                ' text is not Nothing and differs from it. displayConfigValue falls back to
                ' configValue, so a row without its own display text hits the equality branch and
                ' writes nothing.
                If currConfig.configValue Is Nothing Then
                ElseIf currConfig.configValue = currConfig.displayConfigValue Then
                ElseIf Not currConfig.displayConfigValue Is Nothing Then
                    modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                        "as_config_value_display", HttpUtility.HtmlEncode(currConfig.displayConfigValue))
                End If
                ' Validity terms are written only when non-empty, matching the empty-string
                ' normalisation done by CConfigurationRow.
                If Not String.IsNullOrEmpty(currConfig.valid_start) Then _
                    modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                        "as_valid_start", currConfig.valid_start)
                If Not String.IsNullOrEmpty(currConfig.valid_end) Then _
                    modBridgeTraderHelper.XMLCreateAttribute(oDoc, currChildSubNode, _
                        "as_valid_end", currConfig.valid_end)

            Next

        End Sub

    End Class

    ''' <summary>
    ''' Three-level store used both for loaded rows and for cached lookup results. A first key,
    ''' which callers in this class fill with a category, maps to CSymbolRows; that maps a tag to a
    ''' dictionary keyed by CRowKey.
    ''' </summary>
    Private Class CRowStore

        Private ReadOnly m_symbols As New Generic.Dictionary(Of String, CSymbolRows)

        ''' <summary>
        ''' Write-only shortcut that derives the row key from the row. Nothing for either key part
        ''' or for the row throws before anything changes.
        ''' </summary>
        Default Public WriteOnly Property Item(ByVal symbolName As String, ByVal tag As String) As CConfigurationRow
            Set(ByVal Value As CConfigurationRow)

                If symbolName Is Nothing Then Throw New ArgumentNullException("symbolName")
                If tag Is Nothing Then Throw New ArgumentNullException("tag")
                If Value Is Nothing Then Throw New ArgumentNullException("Value")

                ' Delegates to the full setter with the row's own person, symbol ID and validity
                ' text.
                Me.Item(symbolName, tag, Value.personNumber, Value.symID, Value.valid_start, Value.valid_end) = Value
            End Set
        End Property
        ''' <summary>
        ''' Validity terms default to empty strings, which is how rows store missing terms, so a
        ''' lookup with the defaults matches rows that have none.
        ''' </summary>
        Default Public Property Item( _
            ByVal symbolName As String, ByVal tag As String, _
            ByVal person As Integer, ByVal symbolID As Integer?, _
            Optional ByVal configvalidstart As String = "", Optional ByVal configvalidend As String = "" _
            ) As CConfigurationRow
            Get
                ' Reads without creating anything: an unknown first key or tag yields Nothing.
                Dim symbolConfiguration As Generic.Dictionary(Of CRowKey, CConfigurationRow) = Me.GetTagRows(symbolName, tag)
                Dim result As CConfigurationRow = Nothing

                If Not symbolConfiguration Is Nothing Then _
                    symbolConfiguration.TryGetValue( _
                        New CRowKey(person, symbolID, configvalidstart, configvalidend), result)

                Return result
            End Get
            Set(ByVal Value As CConfigurationRow)
                Dim key As CRowKey

                Dim symbolConfiguration As CSymbolRows = Nothing
                ' The setter creates the per-key container on first use, even when the call ends
                ' up removing an entry.
                If Not m_symbols.TryGetValue(symbolName, symbolConfiguration) Then
                    ' Create configuration for the given symbol
                    symbolConfiguration = New CSymbolRows
                    m_symbols.Add(symbolName, symbolConfiguration)
                End If

                key = New CRowKey(person, symbolID, configvalidstart, configvalidend)

                ' Nothing, or a row whose value is Nothing, deletes the entry. Caching a lookup
                ' that found nothing therefore leaves no entry, and that lookup is recomputed next
                ' time.
                If Value Is Nothing OrElse Value.configValue Is Nothing Then
                    ' Delete configuration entry
                    symbolConfiguration.RemoveRow(tag, key)
                Else
                    ' Set configuration entry
                    symbolConfiguration.SetRow(tag, key, Value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the live inner dictionary for the two keys, or Nothing.
        ''' </summary>
        Public Function GetTagRows( _
            ByVal symbolName As String, _
            ByVal tag As String _
            ) As Generic.Dictionary(Of CRowKey, CConfigurationRow)

            Dim oSymbolConfiguration As CSymbolRows = Nothing
            Dim result As Generic.Dictionary(Of CRowKey, CConfigurationRow) = Nothing

            If m_symbols.TryGetValue(symbolName, oSymbolConfiguration) Then _
                oSymbolConfiguration.TryGetTagRows(tag, result)

            Return result

        End Function
        ''' <summary>
        ''' Copy of the rows for the two keys; an unknown first key or tag gives an empty list.
        ''' </summary>
        Public Function GetRows( _
            ByVal symbolName As String, ByVal tag As String) As Generic.List(Of CConfigurationRow)
            Dim result As New Generic.List(Of CConfigurationRow)
            Dim symbolConfiguration As CSymbolRows = Nothing
            If m_symbols.TryGetValue(symbolName, symbolConfiguration) Then
                result.AddRange(symbolConfiguration(tag))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns all configuration
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllRows( _
            ByVal tag As String _
            ) As Generic.List(Of CConfigurationRow)

            ' Concatenates one tag's rows across every first key. CSymbolRows returns an empty
            ' list for a missing tag, so AddRange never receives Nothing.
            Dim result As New Generic.List(Of CConfigurationRow)

            For Each oSymbolConfiguration As CSymbolRows In m_symbols.Values
                result.AddRange(oSymbolConfiguration(tag))
            Next

            Return result
        End Function

    End Class

    ''' <summary>
    ''' Represents configuration for certain row
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CConfigurationRow

        ''' <summary>
        ''' Fields are read-only, so a row never changes after construction; replacing a value means
        ''' filing a new row under the same key.
        ''' </summary>
        Public ReadOnly personNumber As Integer
        Public ReadOnly symID As Integer? = Nothing
        Public ReadOnly symbolName As String = Nothing
        Public ReadOnly category As String = Nothing
        Public ReadOnly tag As String = Nothing
        Public ReadOnly entryDate As DateTime = Date.MinValue
        Public ReadOnly configValue As String = Nothing
        ''' <summary>
        ''' Set only when the display text is non-empty and differs from configValue; otherwise it
        ''' stays Nothing and displayConfigValue falls back to the value.
        ''' </summary>
        Private m_displayConfigValue As String = Nothing
        Private ReadOnly m_flags As RowFlags

        ''' <summary>
        ''' Never Nothing after construction: missing or empty terms are stored as empty strings,
        ''' matching the empty-string defaults used for CRowKey lookups.
        ''' </summary>
        Public ReadOnly valid_start As String = Nothing
        Public ReadOnly valid_end As String = Nothing

        Friend Sub New( _
            ByVal personNumber As Integer, _
            ByVal symID As Integer?, _
            ByVal symbolName As String, _
            ByVal category As String, _
            ByVal tag As String, _
            ByVal rowFlags As RowFlags, _
            ByVal entryDate As DateTime, _
            ByVal configValue As String, _
            ByVal displayConfigValue As String, _
            ByVal valid_start As String, _
            ByVal valid_end As String)

            Me.personNumber = personNumber
            Me.symID = symID

            Me.symbolName = symbolName
            Me.category = category
            Me.tag = tag
            Me.m_flags = rowFlags
            Me.entryDate = entryDate
            Me.configValue = configValue
            ' For example, value "5" with display "5" or display "" stores no separate display
            ' text, while display "five" is kept.
            If Not String.IsNullOrEmpty(displayConfigValue) Then
                If Not configValue = displayConfigValue Then _
                    Me.m_displayConfigValue = displayConfigValue
            End If
            If Not String.IsNullOrEmpty(valid_start) Then
                Me.valid_start = valid_start
            Else
                Me.valid_start = String.Empty
            End If
            If Not String.IsNullOrEmpty(valid_end) Then
                Me.valid_end = valid_end
            Else
                Me.valid_end = String.Empty
            End If

        End Sub

        ''' <summary>
        ''' Returns the separate display text if one was kept, else configValue, which may itself be
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property displayConfigValue() As String
            Get
                If String.IsNullOrEmpty(Me.m_displayConfigValue) Then
                    Return Me.configValue
                Else
                    Return Me.m_displayConfigValue
                End If
            End Get
        End Property

        ''' <summary>
        ''' True when the PreferNonNullSymbol bit is set in the flags given at construction.
        ''' GetConfigurationValue reads it from one row of the group to decide whether
        ''' symbol-specific rows outrank defaults.
        ''' </summary>
        Public ReadOnly Property PreferNonNullSymbol() As Boolean
            Get
                Return (Me.m_flags And RowFlags.PreferNonNullSymbol) = RowFlags.PreferNonNullSymbol
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Represents the key of a group of configuration rows
    ''' </summary>
    ''' <remarks></remarks>
    Private Class CRowGroupKey
        Implements IEquatable(Of CRowGroupKey)

        ''' <summary>
        ''' Key for m_rowsByKey; the constructor requires both the name and the tag.
        ''' </summary>
        Public ReadOnly SymbolName As String
        Public ReadOnly TagKey As CTagKey

        Public Sub New(ByVal symbolName As String, ByVal tag As String, ByVal flags As RowFlags)
            If symbolName Is Nothing Then _
                Throw New ArgumentNullException("symbolName")
            If tag Is Nothing Then _
                Throw New ArgumentNullException("tag")

            Me.SymbolName = symbolName
            Me.TagKey = New CTagKey(tag, flags)
        End Sub

        ''' <summary>
        ''' Delegates to the typed comparison; objects of other types compare unequal because
        ''' TryCast gives Nothing.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean
            Return IEquatable_Equals(TryCast(obj, CRowGroupKey))
        End Function

        Private Function IEquatable_Equals(ByVal other As CRowGroupKey) As Boolean Implements IEquatable(Of CRowGroupKey).Equals
            If other Is Nothing Then
                Return False
            ElseIf Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            ' Flags are not compared, so two keys that differ only in flags are equal; GetHashCode
            ' also ignores them, which keeps the two consistent.
            Return _
                Me.SymbolName = other.SymbolName AndAlso _
                Me.TagKey.Tag = other.TagKey.Tag

        End Function

        ''' <summary>
        ''' Combines the two hashes with the 17/23 multiply-and-add pattern in a Long, that is 17*23
        ''' = 391 plus the name hash, times 23 plus the tag hash. The result is narrowed through
        ''' LongToIntegerNoOverflow. Both parts are checked for Nothing in the constructor.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim result As Long = 17

            Try
                result = result * 23 + _
                    Me.SymbolName.GetHashCode
                result = result * 23 + _
                    Me.TagKey.Tag.GetHashCode
            Catch e As Exception

            End Try

            Return LongToIntegerNoOverflow(result)
        End Function

    End Class

    ''' <summary>
    ''' Represents a class used as a key for configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private Class CRowKey
        Implements IEquatable(Of CRowKey)

        ''' <summary>
        ''' Identifies one row within a category and tag by person, optional symbol ID and the two
        ''' validity texts.
        ''' </summary>
        Public ReadOnly PersonNumber As Integer
        Public ReadOnly SymbolID As Integer?
        Public ReadOnly ValidStart As String
        Public ReadOnly ValidEnd As String

        Public Sub New(ByVal person As Integer, ByVal symbolID As Integer?, ByVal configvalidstart As String, ByVal configvalidend As String)
            Me.PersonNumber = person
            Me.SymbolID = symbolID
            Me.ValidStart = configvalidstart
            Me.ValidEnd = configvalidend
        End Sub

        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean
            Return IEquatable_Equals(TryCast(obj, CRowKey))
        End Function

        Private Function IEquatable_Equals(ByVal other As CRowKey) As Boolean Implements IEquatable(Of CRowKey).Equals
            If other Is Nothing Then
                Return False
            ElseIf Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            ' All four parts must match; symbol IDs compare as nullables, so no value equals only
            ' no value.
            If Me.PersonNumber <> other.PersonNumber Then Return False
            If Not StringsEqual(Me.ValidStart, other.ValidStart) Then Return False
            If Not StringsEqual(Me.ValidEnd, other.ValidEnd) Then Return False
            If Not Me.SymbolID.Equals(other.SymbolID) Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Nothing equals only Nothing, so an empty string and Nothing are different keys. Rows
        ''' store empty strings, which keeps stored keys and looked-up keys aligned.
        ''' </summary>
        Private Shared Function StringsEqual(ByVal s As String, ByVal t As String) As Boolean
            If s Is Nothing Then
                If t Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            Else
                If t Is Nothing Then
                    Return False
                Else
                    Return s = t
                End If
            End If
        End Function

        ''' <summary>
        ''' Same 17/23 scheme over all four parts. A Nothing validity text contributes 17 instead of
        ''' its hash, and a symbol ID with no value hashes as 0.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim result As Long = 17
            Dim integerResult As Integer

            Try
                integerResult = Me.PersonNumber.GetHashCode
                result = result * 23 + integerResult

                If Not Me.ValidStart Is Nothing Then
                    result = result * 23 + Me.ValidStart.GetHashCode
                Else
                    result = result * 23 + 17
                End If
                If Not Me.ValidEnd Is Nothing Then
                    result = result * 23 + Me.ValidEnd.GetHashCode
                Else
                    result = result * 23 + 17
                End If
                result = result * 23 + Me.SymbolID.GetHashCode
            Catch e As Exception

            End Try

            Return LongToIntegerNoOverflow(result)

        End Function

    End Class

    ''' <summary>
    ''' Represents the class used as a key for configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private Class CTagKey
        Implements IEquatable(Of CTagKey)

        ''' <summary>
        ''' Tag text plus the flags read with it; only the tag takes part in equality and hashing.
        ''' </summary>
        Public ReadOnly Tag As String
        Public ReadOnly Flags As RowFlags

        Public Sub New(ByVal s As String, ByVal flags As RowFlags)
            Me.Tag = s
            Me.Flags = flags
        End Sub

        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean
            Return IEquatable_Equals(TryCast(obj, CTagKey))
        End Function
        Private Function IEquatable_Equals(ByVal other As CTagKey) As Boolean Implements IEquatable(Of CTagKey).Equals
            If other Is Nothing Then
                Return False
            ElseIf Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            Return Me.Tag = other.Tag
        End Function

        Public Overrides Function GetHashCode() As Integer

            Dim result As Long = 17

            Try
                ' A Nothing tag throws inside the Try, leaving the hash at 17.
                result = 23 * result + Me.Tag.GetHashCode

            Catch ex As Exception

            End Try

            Return LongToIntegerNoOverflow(result)

        End Function
    End Class

    ''' <summary>
    ''' Bit flags read from rowindex. Value 1 makes GetConfigurationValue rank symbol-specific rows
    ''' ahead of defaults when a symbol is requested.
    ''' </summary>
    <Flags()> _
    Friend Enum RowFlags As Integer
        None = 0
        PreferNonNullSymbol = 1
    End Enum

    ''' <summary>
    ''' Represents configuration of some symbol
    ''' </summary>
    ''' <remarks></remarks>
    Private Class CSymbolRows

        ''' <summary>
        ''' Tag to rows keyed by CRowKey. A tag is present only while it has at least one row,
        ''' because RemoveRow drops emptied tags.
        ''' </summary>
        Private ReadOnly m_tagRows As New Generic.Dictionary(Of String, Generic.Dictionary(Of CRowKey, CConfigurationRow))

        ''' <summary>
        ''' Hands back the live dictionary, so callers see later changes to it.
        ''' </summary>
        Public Function TryGetTagRows(ByVal tag As String, ByRef symbolConfiguration As Generic.Dictionary(Of CRowKey, CConfigurationRow)) As Boolean
            Return Me.m_tagRows.TryGetValue(tag, symbolConfiguration)
        End Function

        ''' <summary>
        ''' Creates the tag's dictionary on first use and overwrites any row already held under the
        ''' same key.
        ''' </summary>
        Public Sub SetRow(ByVal tag As String, ByVal key As CRowKey, ByVal value As CConfigurationRow)

            ' Set or create configuration
            Dim tagConfiguration As Generic.Dictionary(Of CRowKey, CConfigurationRow) = Nothing
            If Not Me.m_tagRows.TryGetValue(tag, tagConfiguration) Then
                ' Create tag configuration
                tagConfiguration = New Generic.Dictionary(Of CRowKey, CConfigurationRow)
                Me.m_tagRows.Add(tag, tagConfiguration)
            End If

            ' Set configuration
            tagConfiguration(key) = value

        End Sub

        ''' <summary>
        ''' Removing an absent key or tag does nothing.
        ''' </summary>
        Public Sub RemoveRow(ByVal tag As String, ByVal key As CRowKey)

            ' Remove configuration
            Dim tagConfiguration As Generic.Dictionary(Of CRowKey, CConfigurationRow) = Nothing
            If Me.m_tagRows.TryGetValue(tag, tagConfiguration) Then
                tagConfiguration.Remove(key)
                If tagConfiguration.Count = 0 Then _
                    Me.m_tagRows.Remove(tag)
            End If

        End Sub

        ''' <summary>
        ''' Returns a new list each time: a snapshot of the tag's rows in dictionary order, or an
        ''' empty list for an unknown tag.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal tag As String) As Generic.List(Of CConfigurationRow)
            Get
                Dim tagConfiguration As Generic.Dictionary(Of CRowKey, CConfigurationRow) = Nothing
                If Me.m_tagRows.TryGetValue(tag, tagConfiguration) Then
                    Return tagConfiguration.Values.ToList
                Else
                    Return New Generic.List(Of CConfigurationRow)
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One end of a validity window. BoundaryDate is the resolved moment, and Kind ranks how
    ''' specific the term was, lower meaning more specific in IsPreferred. The kinds are 1 for an
    ''' exact date, 2 for a weekday term, and 3 for an open end, a time on the effective day or
    ''' another term code. Kind 0 means no branch of GetValidBoundary set it.
    ''' </summary>
    Private Class CValidBoundary
        Public ReadOnly BoundaryDate As DateTime
        Public ReadOnly Kind As Integer
        Public Sub New(ByVal entryDate As DateTime, ByVal kind As Integer)
            Me.BoundaryDate = entryDate
            Me.Kind = kind
        End Sub

    End Class

    ''' <summary>
    ''' Start and end boundary of one row, built by GetValidRange.
    ''' </summary>
    Private Class CValidRange
        Public ReadOnly StartBoundary As CValidBoundary
        Public ReadOnly EndBoundary As CValidBoundary
        Public Sub New( _
            ByVal startdate As CValidBoundary, _
            ByVal enddate As CValidBoundary _
            )
            Me.StartBoundary = startdate
            Me.EndBoundary = enddate
        End Sub
    End Class

    Friend Const NoDate As DateTime = #1/1/1898#

    Public ReadOnly Property MaxEntryDate() As DateTime Implements IConfiguration.MaxEntryDate
        Get
            Return Me.m_configurationData.MaxEntryDate
        End Get
    End Property

    ''' <summary>
    ''' Current data set. Only LoadXml replaces it, always as a whole; nothing in this class adds
    ''' rows to it afterwards.
    ''' </summary>
    Private m_configurationData As New CConfigurationData

    ''' <summary>
    ''' Cached export text; Nothing means ExportXML must build it. LoadXml sets it to freshly built
    ''' XML or to Nothing.
    ''' </summary>
    Private m_exportedXml As String
    ''' <summary>
    ''' Guards m_configurationData, m_resultCache and m_exportedXml as a set, so readers never pair
    ''' a new data set with an old cache.
    ''' </summary>
    Private m_lock As New Object
    ''' <summary>
    ''' Results of GetConfigurationValue keyed by category, tag, person and symbol ID with empty
    ''' validity texts; replaced by an empty store on each load.
    ''' </summary>
    Private m_resultCache As New CRowStore
    Private ReadOnly m_minDate As Date = #1/1/1898#

    Private ReadOnly m_accountList As IAccountInfoList
    Private ReadOnly m_bridgeTrader As CBridgeTrader
    ''' <summary>
    ''' Maps a time zone code to the name passed to TimeZoneInfo.FindSystemTimeZoneById in
    ''' GetValidBoundary.
    ''' </summary>
    Private ReadOnly m_timeZones As New Generic.Dictionary(Of String, String)

    Public Sub New(ByRef accountList As IAccountInfoList, _
        ByRef bridgeTrader As CBridgeTrader)

        ' Registers the single zone entry this class knows; the stored name comes from
        ' getMnemonicUniqueID.
        m_timeZones.Add("NYSE", modBridgeTraderHelper.getMnemonicUniqueID())
        Me.m_accountList = accountList
        Me.m_bridgeTrader = bridgeTrader

    End Sub

    ''' <summary>
    ''' Overloads taking a string wrap it in a StringReader and an XmlReader and end in the
    ''' XmlReader overload. A Nothing input returns False without touching the current data.
    ''' </summary>
    Friend Function LoadXml( _
        ByRef s As String _
        ) As Boolean
        Return Me.LoadXml(s, False)
    End Function
    Friend Function LoadXml( _
        ByRef s As String, _
        ByVal createXml As Boolean _
        ) As Boolean
        ' Creates configuration from XML
        If s Is Nothing Then Return False

        Using sr As New IO.StringReader(s)
            Using oReader As Xml.XmlReader = Xml.XmlReader.Create(sr)
                Return Me.LoadXml(oReader, createXml)
            End Using
        End Using

    End Function
    Friend Function LoadXml( _
        ByRef s As Xml.XmlReader _
        ) As Boolean

        Return Me.LoadXml(s, False)

    End Function
    ''' <summary>
    ''' Parses into a new CConfigurationData first, so a parse failure throws before anything shared
    ''' changes and the old configuration stays in use. Only the swap happens under m_lock.
    ''' </summary>
    Friend Function LoadXml( _
        ByRef s As Xml.XmlReader, _
        ByVal createXml As Boolean _
        ) As Boolean

        ' Creates configuration from XML

        If s Is Nothing Then Return False

        Dim configBuilder As CConfigurationData = New CConfigurationData
        Dim XML As String = Nothing

        configBuilder.ReadXml(s)

        ' With createXml the export text is built now, outside the lock; otherwise ExportXML
        ' builds it on first request.
        If createXml Then XML = configBuilder.ToXml()

        SyncLock Me.m_lock

            ' A new empty cache goes in with the new data, so no result computed from the old rows
            ' survives.
            Me.m_resultCache = New CRowStore
            Me.m_configurationData = configBuilder
            Me.m_exportedXml = XML

        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Builds the export text at most once per loaded data set and returns the cached string
    ''' afterwards; any failure is rethrown wrapped.
    ''' </summary>
    Public Function ExportXML() As String

        Try

            Dim result As String
            SyncLock Me.m_lock
                If Me.m_exportedXml Is Nothing Then _
                    Me.m_exportedXml = Me.m_configurationData.ToXml()
                result = Me.m_exportedXml
            End SyncLock

            Return result

        Catch e As Exception

            Throw New Exception("Failed to export configuration: ", e)

        End Try

    End Function

    ''' <summary>
    ''' Both overloads read under m_lock and return lists built fresh by the data set.
    ''' </summary>
    Public Function GetConfigRows(ByVal tag As String) As Generic.List(Of CConfigurationRow)

        SyncLock Me.m_lock
            Return Me.m_configurationData.GetRows(tag)
        End SyncLock

    End Function

    Public Function GetConfigRows(ByVal category As String, ByVal tag As String) As Generic.List(Of CConfigurationRow)

        SyncLock Me.m_lock
            Return Me.m_configurationData.GetRows(category, tag)
        End SyncLock

    End Function

    ''' <summary>
    ''' Looks the person up in the account list's Hashtable. With no list, no table or no entry, the
    ''' result is a structure holding only default values.
    ''' </summary>
    Public Function GetAccountInfo(ByVal person_number As Integer) As accountInfoStruct Implements IConfiguration.GetAccountInfo
        Dim accounts As Hashtable
        Dim result As accountInfoStruct

        result = New accountInfoStruct

        If Not Me.m_accountList Is Nothing Then
            accounts = Me.m_accountList.GetAccounts
            If Not accounts Is Nothing Then
                result = CType(accounts.Item(person_number), accountInfoStruct)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Retrieves integer configuration
    ''' </summary>
    ''' <param name="symbol"></param>
    ''' <param name="category"></param>
    ''' <param name="tag"></param>
    ''' <param name="defaultValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigurationInt( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal defaultValue As Integer _
        ) As Integer Implements IConfiguration.GetConfigurationInt
        Dim symbolText As String

        ' Uses the current moment as the effective date.
        symbolText = GetConfiguration(person_number, symbol, category, tag)

        Dim result As Integer

        ' Missing, empty and unparseable values all fall back to defaultValue; ParseInteger also
        ' receives the default.
        If Not symbolText Is Nothing Then
            If Not symbolText = "" Then
                'found the row
                Try
                    result = modBridgeTraderHelper.ParseInteger(symbolText, defaultValue)
                Catch ex As Exception
                    result = defaultValue
                End Try
            Else
                'nothing found
                result = defaultValue
            End If
        Else
            'didn't find it
            result = defaultValue
        End If

        Return result

    End Function
    Public Function GetConfigurationString( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal defaultValue As String, _
        ByVal effectiveDate As Date _
        ) As String Implements IConfiguration.GetConfigurationString
        Dim result As String

        ' Nothing from the lookup, meaning no row applied, gives defaultValue. An empty configured
        ' value is returned as it is.
        result = GetConfigurationValue(person_number, symbol, category, tag, False, effectiveDate)
        If result Is Nothing Then result = defaultValue

        Return result
    End Function
    Public Function GetConfigurationString( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal defaultValue As String _
        ) As String Implements IConfiguration.GetConfigurationString

        ' Evaluates validity at the current UTC time.
        Return GetConfigurationString(person_number, symbol, category, tag, defaultValue, Date.UtcNow)

    End Function
    ''' <summary>
    ''' Splits the configured value on "|" into an ArrayList; for example, "a|b" gives two items. A
    ''' configured empty string returns Nothing without using the default. A missing value splits
    ''' defaultValue instead, returning Nothing when that is empty.
    ''' </summary>
    Public Function GetConfigurationArrayList( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal defaultValue As String _
        ) As System.Collections.ArrayList Implements IConfiguration.GetConfigurationArrayList
        Dim symbolText As String
        Dim output As ArrayList
        symbolText = GetConfiguration(person_number, symbol, category, tag)
        output = Nothing
        If Not symbolText Is Nothing Then
            If symbolText.Length > 0 Then
                output = New ArrayList(ArrayList.Adapter(Split(symbolText, "|")))
            Else
                output = Nothing
            End If
        Else
            If defaultValue.Length > 0 Then
                output = New ArrayList(ArrayList.Adapter(Split(defaultValue, "|")))
            Else
                output = Nothing
            End If
        End If
        Return output
    End Function
    Public Function GetConfigurationDisplay( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal defaultValue As String _
        ) As String

        Dim symbolText As String

        ' Asks for the display text, which already falls back to the value; defaultValue is used
        ' only when no row applies.
        symbolText = GetConfigurationValue(person_number, symbol, category, tag, True)

        If symbolText Is Nothing Then
            'didin't find the row
            symbolText = defaultValue
        End If

        Return symbolText
    End Function
    ''' <summary>
    ''' Retrieves double configuration
    ''' </summary>
    ''' <param name="symbol"></param>
    ''' <param name="category"></param>
    ''' <param name="tag"></param>
    ''' <param name="defaultValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigurationDouble( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal defaultValue As Double, _
        ByVal effectiveDate As Date _
        ) As Double Implements IConfiguration.GetConfigurationDouble

        ' Same fallback rules as GetConfigurationInt, but evaluated at the given effective date.
        Dim symbolText As String = GetConfigurationValue(person_number, symbol, category, tag, False, effectiveDate)
        Dim result As Double

        If Not symbolText Is Nothing Then
            If Not symbolText = "" Then
                'found the row
                Try
                    result = modBridgeTraderHelper.ParseDouble(symbolText, defaultValue)
                Catch ex As Exception
                    result = defaultValue
                End Try
            Else
                'nothing found
                result = defaultValue
            End If
        Else
            'didn't find it
            result = defaultValue
        End If

        Return result

    End Function
    ''' <summary>
    ''' Retrieves double configuration for this moment
    ''' </summary>
    ''' <param name="symbol"></param>
    ''' <param name="category"></param>
    ''' <param name="tag"></param>
    ''' <param name="defaultValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigurationDouble( _
        ByVal person_number As Integer, _
        ByVal symbol As String, _
        ByVal category As String, _
        ByVal tag As String, _
        ByVal defaultValue As Double _
        ) As Double Implements IConfiguration.GetConfigurationDouble

        Return Me.GetConfigurationDouble(person_number, symbol, category, tag, defaultValue, Date.UtcNow)

    End Function
    Public Function GetConfiguration( _
        ByVal person_number As Integer, _
        ByVal symbol As String, _
        ByVal category As String, _
        ByVal tag As String _
        ) As String Implements IConfiguration.GetConfiguration

        ' Raw value at the current moment; Nothing when no row applies.
        Return Me.GetConfigurationValue(person_number, symbol, category, tag, False)

    End Function
    Private Function GetConfigurationValue( _
        ByVal person_number As Integer, _
        ByVal symbol As String, _
        ByVal category As String, _
        ByVal tag As String, _
        ByVal displayValue As Boolean _
        ) As String

        Return Me.GetConfigurationValue(person_number, symbol, category, tag, displayValue, Date.UtcNow)

    End Function

    ''' <summary>
    ''' Returns true if the candidate row is to be preferred to the current best row
    ''' </summary>
    ''' <param name="currentBest"></param>
    ''' <param name="candidate"></param>
    ''' <param name="candidateRange"></param>
    ''' <param name="symbolObject"></param>
    ''' <param name="currentDate"></param>
    ''' <param name="effectiveDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPreferred( _
        ByVal currentBest As CConfigurationRow, _
        ByVal candidate As CConfigurationRow, _
        ByVal candidateRange As CValidRange, _
        ByRef symbolObject As ISymbol, _
        ByVal currentDate As Date, _
        ByVal effectiveDate As Date _
        ) As Boolean
        Dim bestRange As CValidRange = Nothing
        Dim result As Boolean = False

        ' The first in-range row offered for a slot always wins.
        If currentBest Is Nothing Then Return True

        ' When both rows carry the same validity texts, with Nothing and empty counting as equal,
        ' the one entered on the same date or later wins. Ties go to the candidate, so among equal
        ' rows the last one enumerated is kept.
        If ValidTermsMatch(currentBest.valid_start, candidate.valid_start) And _
            ValidTermsMatch(currentBest.valid_end, candidate.valid_end) And _
            candidate.entryDate >= currentBest.entryDate Then
            ' Same validity, the newer row wins
            result = True
        Else
            ' Otherwise resolved boundaries are compared. The caller already computed
            ' candidateRange, while the best row's range is recomputed here with the same dates. A
            ' candidate wins if either of its boundaries has a lower Kind, for example an exact
            ' date (1) against an open end (3). With equal start kinds it wins by starting later,
            ' and with equal end kinds by ending earlier, so the narrower window is kept.
            bestRange = GetValidRange(symbolObject, currentBest, currentDate, effectiveDate)

            ' A best row whose start or end resolved to Kind 0 is always replaced.
            If bestRange.StartBoundary.Kind = 0 Or bestRange.EndBoundary.Kind = 0 Then
                result = True
            ElseIf bestRange.StartBoundary.Kind > candidateRange.StartBoundary.Kind Or _
                    bestRange.EndBoundary.Kind > candidateRange.EndBoundary.Kind Then
                ' Candidate validity is more specific
                result = True
            ElseIf bestRange.StartBoundary.Kind = candidateRange.StartBoundary.Kind And _
                    bestRange.StartBoundary.BoundaryDate < candidateRange.StartBoundary.BoundaryDate Then
                ' Candidate starts later
                result = True
            ElseIf bestRange.EndBoundary.Kind = candidateRange.EndBoundary.Kind And _
                    bestRange.EndBoundary.BoundaryDate > candidateRange.EndBoundary.BoundaryDate Then
                ' Candidate ends earlier
                result = True
            End If
        End If

        Return result
    End Function
    ''' <summary>
    ''' Treats Nothing and empty as the same missing term. For example, Nothing and "" match, while
    ''' Nothing and "eFri" do not; two non-empty texts match only when identical.
    ''' </summary>
    Private Function ValidTermsMatch(ByVal first As String, ByVal second As String) As Boolean
        Dim result As Boolean

        If String.IsNullOrEmpty(first) And String.IsNullOrEmpty(second) Then
            result = True
        ElseIf first Is Nothing Then
            result = False
        ElseIf second Is Nothing Then
            result = False
        ElseIf first = second Then
            result = True
        Else
            result = False
        End If

        Return result

    End Function
    ''' <summary>
    ''' Returns configuration entry, using the cache when possible
    ''' </summary>
    ''' <param name="symbol"></param>
    ''' <param name="category"></param>
    ''' <param name="tag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetConfigurationValue( _
        ByVal person_number As Integer, _
        ByVal symbol As String, ByVal category As String, ByVal tag As String, _
        ByVal displayValue As Boolean, _
        ByVal effectiveDate As Date _
        ) As String

        ' Resolves one request in four stages: turn the symbol into an ID, fetch the person's
        ' group and office, scan the category and tag rows into eight best-row slots, then pick
        ' the filled slot with the lowest priority number.
        Dim result As String = Nothing
        Dim oConfigurationReturned As CConfigurationRow = Nothing
        Dim symID As Nullable(Of Integer) = Nothing
        Dim symbolObject As ISymbol = Nothing
        Dim accountInfo As accountInfoStruct
        Dim configurations As Generic.Dictionary(Of CRowKey, CConfigurationRow)
        Dim configurationDefault As CConfigurationRow
        Dim configurationOfficeDefault As CConfigurationRow
        Dim configurationGroupDefault As CConfigurationRow
        Dim configurationPersonDefault As CConfigurationRow
        Dim configurationSymbolDefault As CConfigurationRow
        Dim configurationOffice As CConfigurationRow
        Dim configurationGroup As CConfigurationRow
        Dim configurationPersonal As CConfigurationRow
        Dim priorityOffset As Integer
        Dim sortedConfigurations As Generic.SortedList(Of Integer, CConfigurationRow)
        Dim currentDate As Date
        Dim cacheable As Boolean
        Dim rowRange As CValidRange
        Dim sameSymbol As Boolean

        ' A symbol known to the bridge trader is replaced by its ID; otherwise the text itself is
        ' parsed as an ID. An empty symbol leaves symID as Nothing.
        If Not String.IsNullOrEmpty(symbol) Then
            symbolObject = m_bridgeTrader?.Symbols(symbol)
            If Not symbolObject Is Nothing Then
                symID = symbolObject.ID
            Else
                symID = modBridgeTraderHelper.ParseNullableInteger(symbol)
            End If
            ' An ID of Integer.MinValue is moved up by one before it is used in keys and
            ' comparisons.
            If symID = Integer.MinValue Then symID += 1
        End If

        ' Fetched before the lock is taken; its group and office numbers decide which rows fill
        ' the group and office slots.
        accountInfo = GetAccountInfo(person_number)

        SyncLock Me.m_lock
            ' The cache key has empty validity texts and ignores effectiveDate. This holds because
            ' results are cached only when no row of the group carries validity terms, and then
            ' every row spans all dates, so the date cannot change the outcome.
            oConfigurationReturned = Me.m_resultCache(category, tag, person_number, symID, "", "")
            ' Date.MinValue is taken to mean now.
            If effectiveDate = Date.MinValue Then effectiveDate = Date.UtcNow

            If oConfigurationReturned Is Nothing Then
                configurationDefault = Nothing
                configurationOfficeDefault = Nothing
                configurationGroupDefault = Nothing
                configurationPersonDefault = Nothing
                configurationSymbolDefault = Nothing
                configurationOffice = Nothing
                configurationGroup = Nothing
                configurationPersonal = Nothing

                configurations = Me.m_configurationData(category, tag)
                ' Returning from inside SyncLock still releases the lock; no rows for the category
                ' and tag means no value.
                If configurations Is Nothing OrElse configurations.Count = 0 Then Return Nothing

                ' currentDate feeds expiry terms, while effectiveDate decides whether a row is in
                ' force; both stay fixed for the whole scan.
                currentDate = Date.UtcNow
                cacheable = True

                For Each configRow As CConfigurationRow In configurations.Values
                    ' One row with a validity term anywhere in the group makes the whole result
                    ' uncacheable.
                    If Not String.IsNullOrEmpty(configRow.valid_start) OrElse _
                        Not String.IsNullOrEmpty(configRow.valid_end) Then
                        ' The result depends on the moment, do not cache it
                        cacheable = False
                    End If

                    rowRange = GetValidRange(symbolObject, configRow, currentDate, effectiveDate)

                    ' Rows whose window does not contain effectiveDate are ignored, and both
                    ' boundaries are inclusive. A row with no terms spans MinValue to MaxValue and
                    ' is always in force.
                    If effectiveDate >= rowRange.StartBoundary.BoundaryDate And _
                        effectiveDate <= rowRange.EndBoundary.BoundaryDate Then

                        ' Nullable Equals: when no symbol is requested, rows without a symbol
                        ' count as the same symbol, so they fill the symbol slots rather than the
                        ' default slots.
                        sameSymbol = configRow.symID.Equals(symID)

                        ' Each in-range row goes into the first slot it fits, in this order: the
                        ' person's symbol row, the person's default (not for person 1), group
                        ' symbol, group default, office symbol, office default, then person 1's
                        ' symbol row and default. A row matching an earlier test is never
                        ' considered for a later one.
                        If configRow.personNumber = person_number And sameSymbol Then
                            If IsPreferred(configurationPersonal, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationPersonal = configRow
                        ElseIf configRow.personNumber = person_number And Not configRow.personNumber = 1 And _
                            Not configRow.symID.HasValue Then
                            If IsPreferred(configurationPersonDefault, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationPersonDefault = configRow
                        ElseIf configRow.personNumber = accountInfo.GroupNumber And sameSymbol Then
                            If IsPreferred(configurationGroup, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationGroup = configRow
                        ElseIf configRow.personNumber = accountInfo.GroupNumber And Not configRow.symID.HasValue Then
                            If IsPreferred(configurationGroupDefault, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationGroupDefault = configRow
                        ElseIf configRow.personNumber = accountInfo.OfficeNumber And sameSymbol Then
                            If IsPreferred(configurationOffice, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationOffice = configRow
                        ElseIf configRow.personNumber = accountInfo.OfficeNumber And Not configRow.symID.HasValue Then
                            If IsPreferred(configurationOfficeDefault, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationOfficeDefault = configRow
                        ElseIf configRow.personNumber = 1 And sameSymbol Then
                            If IsPreferred(configurationSymbolDefault, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationSymbolDefault = configRow
                        ElseIf configRow.personNumber = 1 And Not configRow.symID.HasValue Then
                            If IsPreferred(configurationDefault, configRow, rowRange, symbolObject, currentDate, effectiveDate) Then _
                                configurationDefault = configRow
                        End If
                    End If
                Next

                ' Slot rows are ranked by a fixed number, and the lowest number wins.
                sortedConfigurations = New Generic.SortedList(Of Integer, CConfigurationRow)

                priorityOffset = 0
                ' When a symbol is requested and the flag is set on whichever row the dictionary
                ' yields first, the default slots move back by 8 (2→10, 4→12, 6→14, 8→16). Any
                ' symbol-specific row then outranks every default. Example: a personal default (2)
                ' and a global symbol row (7) are found. Without the flag the personal default
                ' wins; with it the symbol row wins, because 7 < 10.
                If Not String.IsNullOrEmpty(symbol) AndAlso configurations.Values.First.PreferNonNullSymbol Then
                    priorityOffset = 8
                End If

                ' Only filled slots whose row has a positive person number are ranked, since an
                ' empty slot compares as Nothing and fails the test. Group rows also need a
                ' positive group number for the person. Keys never collide, because the shifted
                ' defaults land on even numbers above 8.
                If configurationPersonal?.personNumber > 0 Then _
                    sortedConfigurations.Add(1, configurationPersonal)
                If configurationPersonDefault?.personNumber > 0 Then _
                    sortedConfigurations.Add(2 + priorityOffset, configurationPersonDefault)
                If configurationGroup?.personNumber > 0 AndAlso accountInfo.GroupNumber > 0 Then _
                    sortedConfigurations.Add(3, configurationGroup)
                If configurationGroupDefault?.personNumber > 0 AndAlso accountInfo.GroupNumber > 0 Then _
                    sortedConfigurations.Add(4 + priorityOffset, configurationGroupDefault)
                If configurationOffice?.personNumber > 0 Then _
                    sortedConfigurations.Add(5, configurationOffice)
                If configurationOfficeDefault?.personNumber > 0 Then _
                    sortedConfigurations.Add(6 + priorityOffset, configurationOfficeDefault)
                If configurationSymbolDefault?.personNumber > 0 Then _
                    sortedConfigurations.Add(7, configurationSymbolDefault)
                If configurationDefault?.personNumber > 0 Then _
                    sortedConfigurations.Add(8 + priorityOffset, configurationDefault)

                ' FirstOrDefault on a SortedList's values gives the row with the lowest key, or
                ' Nothing when no slot was ranked.
                oConfigurationReturned = sortedConfigurations.Values.FirstOrDefault

                If cacheable Then
                    ' A Nothing result is not kept because the store setter removes instead, so
                    ' lookups that find nothing are rescanned each time.
                    Me.m_resultCache(category, tag, person_number, symID, "", "") = oConfigurationReturned
                End If
            End If
        End SyncLock

        ' The chosen row, from the cache or fresh, is turned into text after the lock is released.
        ' For display requests, displayConfigValue already falls back to configValue.
        If oConfigurationReturned Is Nothing Then
            result = Nothing
        ElseIf displayValue Then
            If Not oConfigurationReturned.displayConfigValue Is Nothing Then
                result = oConfigurationReturned.displayConfigValue
            Else
                result = oConfigurationReturned.configValue
            End If
        Else
            result = oConfigurationReturned.configValue
        End If

        Return result

    End Function

    Private Function GetValidRange( _
        ByRef symbolObject As ISymbol, _
        ByRef configurationRow As CConfiguration.CConfigurationRow, _
        ByVal currentDate As DateTime, _
        ByVal effectiveDate As DateTime _
        ) As CConfiguration.CValidRange

        ' Resolves both validity texts of one row against the same currentDate and effectiveDate.
        Return New CConfiguration.CValidRange( _
            Me.GetValidBoundary(symbolObject, _
                False, configurationRow.valid_start, _
                currentDate, effectiveDate), _
            Me.GetValidBoundary(symbolObject, _
                True, configurationRow.valid_end, _
                currentDate, effectiveDate))

    End Function

    Private Function GetValidBoundary( _
        ByRef symbolObject As ISymbol, _
        ByVal isEnd As Boolean, _
        ByVal validText As String, _
        ByVal currentDate As DateTime, _
        ByVal effectiveDate As DateTime _
        ) As CConfiguration.CValidBoundary

        ' Get validterm information
        Dim kind As Integer
        ' Turns one validity text into a moment and a Kind. An empty text is open: MinValue for a
        ' start, MaxValue for an end. Other recognised forms are yyyyMMdd possibly followed by
        ' more text, a leading space with a time on the effective day, a weekday code such as
        ' eFri, or another term code handed to the calendar. Dated forms may add a time after a
        ' space, optionally followed by a two-letter zone code.
        Dim validDate As DateTime
        Dim tempDate As DateTime
        Dim termCode As String
        Dim expiryDate As DateTime
        Dim timeText As String
        Dim timeZoneCode As String
        Dim timeZoneName As String
        Dim atz As TimeZoneInfo

        If String.IsNullOrEmpty(validText) Then
            kind = 3
            If isEnd Then
                validDate = Date.MaxValue
            Else
                validDate = Date.MinValue
            End If
        Else
            ' Only the first eight characters are tried as a date, so a time may follow them.
            If validText.Length >= 8 AndAlso DateTime.TryParseExact(validText.Substring(0, 8), "yyyyMMdd", _
                    System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, tempDate) Then
                ' Exact date
                kind = 1
                validDate = tempDate
            ElseIf validText.IndexOf(" ") = 0 Then
                ' Time of the effective day
                kind = 3
                ' Text beginning with a space means a time on the effective date; the time itself
                ' is added below.
                validDate = effectiveDate.Date
            ElseIf validText.IndexOf(" ") > 1 Or validText.IndexOf(":") = -1 Then
                If validText.IndexOf(" ") > 1 Then
                    termCode = validText.Substring(0, validText.IndexOf(" "))
                Else
                    termCode = validText
                End If

                Select Case termCode
                    Case "eSun", "eMon", "eTue", "eWed", "eThu", "eFri", "eSat"
                        ' Day of the week around the effective date
                        kind = 2
                        ' Weekday codes resolve to the matching day within three days either side
                        ' of effectiveDate; for example, eMon with an effective Wednesday gives
                        ' the Monday two days earlier.
                        validDate = LKUFWeekDays(effectiveDate)(termCode)
                    Case Else
                        ' Expiry term
                        kind = 3
                        If Not symbolObject Is Nothing Then
                            ' Other codes are passed to the calendar upper-cased, relative to
                            ' currentDate, with the symbol's two currencies. Without a known
                            ' symbol the date stays MinValue, which also skips the time and
                            ' session steps below.
                            expiryDate = m_bridgeTrader.Calendar.ExpiryDate(currentDate, termCode.ToUpper, symbolObject.CCY1, symbolObject.CCY2)
                            validDate = expiryDate.Date
                        End If
                End Select
            End If

            ' A time is applied only after a space and only to a finite date. Example: "eFri
            ' 17:00" gives Kind 2 and the nearby Friday, then 17:00:00 is added.
            If validText.IndexOf(" ") >= 0 And validDate <> Date.MinValue And validDate <> Date.MaxValue Then
                ' Time is given, optionally followed by a time zone code
                timeText = validText.Substring(validText.IndexOf(" ") + 1)
                timeZoneCode = ""
                ' If the time does not parse, its last two characters are taken as a zone code and
                ' the rest is parsed again. If that also fails, TryParse leaves midnight and
                ' nothing is added.
                If Not DateTime.TryParse(timeText, tempDate) Then
                    timeZoneCode = timeText.Substring(timeText.Length - 2)
                    DateTime.TryParse(timeText.Substring(0, timeText.Length - 2), tempDate)
                End If
                ' Only hours, minutes and seconds are taken from the parsed value; its date part
                ' is ignored.
                validDate += New TimeSpan(tempDate.Hour, tempDate.Minute, tempDate.Second)

                timeZoneName = Nothing
                ' A known zone code converts the time, read as local to that zone, into UTC. An
                ' unknown code, or a lookup or conversion failure, leaves the time unconverted.
                If Not String.IsNullOrEmpty(timeZoneCode) AndAlso m_timeZones.TryGetValue(timeZoneCode, timeZoneName) Then
                    Try
                        atz = TimeZoneInfo.FindSystemTimeZoneById(timeZoneName)
                        validDate = TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(validDate, DateTimeKind.Unspecified), atz)
                    Catch ee As Exception

                    End Try
                End If
            ElseIf validDate <> Date.MinValue And validDate <> Date.MaxValue Then
                ' A dated term without a time is widened to the trading session: an end uses
                ' ClosingDateTime and a start uses OpeningDateTime of that day, both supplied by
                ' the bridge trader.
                If isEnd Then
                    validDate = m_bridgeTrader.ClosingDateTime(validDate)
                Else
                    validDate = m_bridgeTrader.OpeningDateTime(validDate)
                End If
            End If
        End If

        Return New CConfiguration.CValidBoundary(validDate, kind)

    End Function

    ''' <summary>
    ''' Returns the dates of the 7 days around certain date, by day of the week
    ''' </summary>
    ''' <param name="today"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LKUFWeekDays( _
        ByVal today As Date _
        ) As Generic.Dictionary(Of String, Date)

        ' Seven consecutive days starting three days before the given date, each keyed by its
        ' weekday code. Every code therefore appears exactly once, and the given date's own
        ' weekday maps to that date with its time dropped.
        Dim result As New Generic.Dictionary(Of String, Date)

        today = today.AddDays(-3)

        For numberOfDays As Integer = 1 To 7
            result.Add(Me.GetWeekDayCode(today.Date), today.Date)

            today = today.AddDays(1)
        Next

        Return result
    End Function
    Private Function GetWeekDayCode(ByVal s As DateTime) As String
        Dim result As String
        ' Maps DayOfWeek to the codes that GetValidBoundary recognises as weekday terms.
        Select Case s.DayOfWeek
            Case DayOfWeek.Sunday
                result = "eSun"
            Case DayOfWeek.Monday
                result = "eMon"
            Case DayOfWeek.Tuesday
                result = "eTue"
            Case DayOfWeek.Wednesday
                result = "eWed"
            Case DayOfWeek.Thursday
                result = "eThu"
            Case DayOfWeek.Friday
                result = "eFri"
            Case DayOfWeek.Saturday
                result = "eSat"
            Case Else
                result = ""
        End Select

        Return result
    End Function

End Class
