' Shows a filterable grid of configuration rows for each liquidity provider and for one
' product-setting group, read through the remoting client and optionally resolved for one selected
' office or person. InitializeTheRows is the single rebuild path. The constructors, load, language
' change, the filter combos, the view radio buttons, the update button and the application's
' configuration-update events all call it. It refills both filter combos and merges the rows into
' PtGridView. The fields m_filterClassification and m_filterConfigName carry the combo choices
' between rebuilds, and m_initializing keeps the combo handlers from starting a rebuild while one
' is already running.
Imports PTModels
Imports PTStrings
Imports PTPresentation
Imports PTJabber
Imports Models
Imports DevExpress.XtraGrid.Views.Grid
Imports ProTrader.Controls
Imports ProTrader.Utilities
Imports System.Windows.Forms
Imports BridgeTraderInterfaces

Namespace Forms
Public Class PTFormConfiguration
    Inherits PTForm

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        ' Int32.MinValue is the "no initial LP" sentinel, so this overload never preselects an LP
        ' in the classification filter.
        Me.New(LoadedByWorkspace, dockableWindow, Int32.MinValue)
    End Sub
    ''' <summary>
    ''' CTOR for initially selecting a specified LP in the LP Filter combo.
    ''' </summary>
    ''' <param name="LoadedByWorkspace"></param>
    ''' <param name="dockableWindow"></param>
    ''' <param name="lpID">Initial LP selection. Set to Int32.MinValue if none</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal lpID As Integer)
        ' This call is required by the Windows Form Designer.
        MyBase.New(LoadedByWorkspace, dockableWindow)
        ' Stored before DoOnCreate and load run, so the first InitializeTheRows can turn this LP
        ' id into the "LP<id>" classification filter; it is reset to the sentinel there, so it
        ' only affects that first build.
        m_initializingLPID = lpID
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()
    End Sub
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()

    End Sub

    ''' <summary>
    ''' Taken from AccountSelector in DoOnCreate; GetSelectedAccount reads the office and person
    ''' choice from it when rows are resolved per account.
    ''' </summary>
    Private m_accountManager As PTAccountSelectorManager
    ''' <summary>
    ''' True only while InitializeTheRows runs; the combo SelectedIndexChanged handlers return early
    ''' on it, so the selection InitComboBox sets does not start a nested rebuild.
    ''' </summary>
    Private m_initializing As Boolean = False
    ''' <summary>
    ''' Set only after CreateGridColumns has built the layout; rdoViewAll_CheckedChanged waits on it
    ''' so designer-time radio changes do not fill a grid that has no columns.
    ''' </summary>
    Private m_gridColumnsCreated As Boolean = False
    ''' <summary>
    ''' Replaced on every rebuild with the remoting client's current LP table; getUpdateData looks
    ''' rows up in it by the integer parsed from a config row's tag.
    ''' </summary>
    Private m_hashLP_byLPID As Hashtable
    ''' <summary>
    ''' "ALL" is the sentinel for no filter; otherwise it holds a config name as produced in
    ''' InitializeTheRows (a category for LP rows, a tag for product rows).
    ''' </summary>
    Private m_filterConfigName As String = "ALL" 'selects a specific configuration name (from cbo)
    ''' <summary>
    ''' "ALL" or a classification key: "LP&lt;id&gt;" for a liquidity provider or "Product Setting"
    ''' for the product group.
    ''' </summary>
    Private m_filterClassification As String = "ALL" 'selects a specific LP or PRODUCT_SETTING (from cbo)
    Private m_initializingLPID As Integer = Int32.MinValue

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.configurations")
        End Get
    End Property

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' Reapplies the workspace grid style after the base form restyles itself, so theme changes
        ' reach the grid.
        PtGridView.Style = Main.workspace.styles.grid
    End Sub

    ''' <summary>
    ''' Without string resources the columns are not built and m_gridColumnsCreated stays False, so
    ''' later code that checks that flag skips loading rows.
    ''' </summary>
    Private Sub CreateGridColumns()
        If mStrings Is Nothing Then Return

        PtGridView.OptionsFilter.AllowFilterEditor = True


        ' "ix", "tag" and "key" are hidden columns. "ix" holds the running row index, "key" the
        ' classification key that the first sort uses, and "tag" the raw config tag.
        PtGridView.CreateDataColumn("ix", System.Type.GetType("System.Int32"), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("tag", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("key", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.classification", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.level", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("lbl.symbol.titlecase", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.configuration", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.value", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        ' Hidden column that feeds the hover tooltip in PtGridView_HoverRowCell; only
        ' ROUTE_ENABLED rows get non-empty text.
        PtGridView.CreateDataColumn("ConfigValueTooltip", System.Type.GetType("System.String"), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        ' Holds the whole LP structure per row so PtGridView_CustomDrawCell can color route rows
        ' by its dealerEnabled and serviceReady flags.
        PtGridView.CreateDataColumn("lpRowStruct", GetType(BridgeTraderInterfaces.lpRowStruct), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        PtGridView.CreateLayout(System.Windows.Forms.DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
        m_gridColumnsCreated = True
    End Sub

    Private Sub AdjustControlPositions()
        Dim lblSizer As New System.Windows.Forms.Label
        lblSizer.AutoSize = True
    End Sub

    Private Sub InitCboClass(ByVal nameList As SortedList(Of String, Models.PTListItem(Of String)))
        InitComboBox(cboClassifications, nameList)
    End Sub
    Private Sub InitCboCategories(ByVal catList As SortedList(Of String, Models.PTListItem(Of String)))
        InitComboBox(cboCategories, catList)
    End Sub
    ''' <summary>
    ''' Rebuilds a filter combo with an "ALL" entry first, followed by the sorted list, and
    ''' reselects the filter value that this form currently holds.
    ''' </summary>
    Private Sub InitComboBox(ByVal edit As Controls.PTStylableLookUpEdit, ByVal list As SortedList(Of String, Models.PTListItem(Of String)))
        Dim selectedKey As String = ""

        ' The combo is recognised by reference, so each filter keeps its own remembered choice
        ' across rebuilds.
        If edit Is cboCategories Then
            selectedKey = m_filterConfigName
        ElseIf edit Is cboClassifications Then
            selectedKey = m_filterClassification
        End If

        ' The selection stays at -1 when the remembered key is neither "ALL" nor present in the
        ' new list.
        Dim iIndex As Integer = -1
        If selectedKey = "ALL" Then iIndex = 0
        Dim myList As New List(Of Models.PTListItem(Of String))
        myList.Add(New PTListItem(Of String)("ALL", mStrings.GetValue("label.all.uppercase")))
        For Each kvp As KeyValuePair(Of String, PTListItem(Of String)) In list
            myList.Add(kvp.Value)
            ' Example: with selectedKey "LP3" and list keys LP1, LP3, myList becomes ALL(0),
            ' LP1(1), LP3(2), so iIndex is 2.
            If kvp.Key = selectedKey Then iIndex = myList.Count - 1
        Next
        Models.PTListItem(Of String).SetControl(edit, myList, iIndex)
    End Sub

    ''' <summary>
    ''' Used with Control.Invoke so the account choice is read on the UI thread; the ByRef results
    ''' come back through the argument array.
    ''' </summary>
    Private Delegate Sub dlgGetSelectedAccount(ByRef office_number As String, ByRef account_number As String)
    Private Sub GetSelectedAccount(ByRef office_number As String, ByRef account_number As String)
        ' The office is always taken from the selector; the person is used only when a single
        ' person is chosen.
        office_number = m_accountManager.SelectedOffice
        '--- default to 1 (first office) if 'All' or '*' is selected.
        '--- apply the same logic in the Rule Engine: one task = one office or person (one login = one office or person)
        If (office_number = "All") Or (office_number = "*") Then
            office_number = "1"
        End If
        ' Falls back to the office number as the account when all persons are selected. Example:
        ' office "All" with all persons gives "1" for both outputs.
        account_number = office_number
        If m_accountManager.AllPersonsSelected = False Then
            account_number = m_accountManager.SelectedPerson
        End If

    End Sub
    Private Function getLPClassificationName(ByVal lpRow As lpRowStruct) As String
        ' Builds the classification label from the LP name plus the localized transaction-type
        ' text, wrapped as "<name> (<type> LP)".
        Return lpRow.lpName & " (" & mStrings.GetValue(Main.ptApplication.getLPTxnTypeString(lpRow.txnType)) & " LP)"
    End Function
    ''' <summary>
    ''' Rebuilds the grid and both filter combos from scratch. A non-null ex is rethrown wrapped, so
    ''' it ends up in the error log below instead of building rows.
    ''' </summary>
    Private Sub InitializeTheRows(ByVal ex As Exception)
        Try
            m_initializing = True
            ' The grid is emptied first, so if anything below fails the grid stays empty rather
            ' than partly stale.
            PtGridView.DataClear(False)
            If ex IsNot Nothing Then
                Throw New Exception("InitializeTheRows() init exception: " & ex.Message, ex)
            End If
            ' Classification sources keyed "PRODUCT1" for the single product-setting group or
            ' "LP<id>" for each liquidity provider; the value is the product tag string or the
            ' lpRowStruct.
            Dim hash_by_LPID_or_PRODUCT_SETTING As New Dictionary(Of String, Object)
            Dim ixAdd As Integer = 0
            Dim configRows As List(Of CConfiguration.CConfigurationRow)

            ' The product entry's value is later passed to GetConfigRows as its lookup tag.
            hash_by_LPID_or_PRODUCT_SETTING("PRODUCT1") = "BEST_PRICE_OPTION_FEEDS"
            m_hashLP_byLPID = Main.ptApplication.BTRemotingClient.LiquidityProviders()
            For Each o As Object In m_hashLP_byLPID
                Dim lpRecord As DictionaryEntry = o
                Dim lpRow As lpRowStruct = lpRecord.Value
                Dim lpKey As String = "LP" & lpRow.lpID
                hash_by_LPID_or_PRODUCT_SETTING(lpKey) = lpRow
                ' Converts a requested initial LP id into its classification filter key while the
                ' LP table is scanned.
                If m_initializingLPID = lpRow.lpID Then
                    m_filterClassification = lpKey
                End If
            Next
            If m_initializingLPID > Int32.MinValue Then
                m_initializingLPID = Int32.MinValue
            End If

            '--- validate account combo choice
            Dim office_number As String = ""
            Dim account_number As String = ""
            ' When called off the UI thread (for example from OnUpdate), the selector is read
            ' through Invoke on the top-level control; otherwise it is read directly.
            If Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.InvokeRequired Then
                Dim accountArgs As Object() = {office_number, account_number}
                Me.TopLevelControl.Invoke(New dlgGetSelectedAccount(AddressOf GetSelectedAccount), accountArgs)
                office_number = CStr(accountArgs(0))
                account_number = CStr(accountArgs(1))
            Else
                GetSelectedAccount(office_number, account_number)
            End If


            ' Config-name choices, keyed by name so each name appears once and in sorted order.
            Dim sl As New SortedList(Of String, Models.PTListItem(Of String)) 'for the config name combo (on right)
            ' Every classification is added to this list before the classification filter is
            ' applied, so the left combo always offers all LPs and the product group.
            Dim slClassifications As New SortedList(Of String, Models.PTListItem(Of String)) 'for the LP-Product filter combo (on left)
            ' Rows are gathered here and merged into the grid in one call at the end.
            Dim dataList As New List(Of Controls.PTGridDEView.bulkMatchUpdateData)

            For Each kvp As KeyValuePair(Of String, Object) In hash_by_LPID_or_PRODUCT_SETTING
                Dim currentRoute As lpRowStruct
                Dim configGetTag As String = ""
                Dim configSetTag As String = ""
                Dim filterStrClassTag As String = ""
                Dim classifyString As String = ""
                Dim configStrTag As String = ""
                Dim bChk As Boolean = False 'false = LP
                '*******
                '* filterStrClassTag  value     LP or Product key from hash_by_LPID_or_PRODUCT_SETTING
                '* classifyString     display   display name for the filterStrClassTag 
                '* configStrTag       LPID or "Product Setting"
                '*******

                If kvp.Key.StartsWith("LP") Then
                    'set Value pairs for filter combo (LP and Product Setting name pairs)
                    currentRoute = kvp.Value
                    ' For an LP, config rows are fetched by its numeric id and only categories
                    ' containing "ROUTE" are kept further down.
                    configStrTag = currentRoute.lpID.ToString ' the LPID
                    filterStrClassTag = kvp.Key 'LP1, LP2 etc. key for the filter and classifying string
                    classifyString = getLPClassificationName(currentRoute)
                    bChk = False
                Else
                    ' For the product group, the tag string itself is the fetch key, and all of
                    ' its rows are kept.
                    configStrTag = kvp.Value.ToString 'Product # (& and filterStrClassTag)
                    filterStrClassTag = "Product Setting" 'key for the grid filter and classifying string
                    classifyString = mStrings.GetValue("lbl.product.setting") 'classifying string for config LP ID Product Setting
                    bChk = True ' Product Setting configs
                End If
                Dim autoCompleteClassItem As Models.PTListItem(Of String)
                ' Each classification key is added once; the same list item is reused as the row's
                ' classification label and "key" value.
                If Not slClassifications.TryGetValue(filterStrClassTag, autoCompleteClassItem) Then
                    autoCompleteClassItem = New Models.PTListItem(Of String)(filterStrClassTag, classifyString)
                    slClassifications.Add(filterStrClassTag, autoCompleteClassItem)
                End If
                '--- apply filter criteria (cfg component and lp drop downs)
                If m_filterClassification = "ALL" Or m_filterClassification = filterStrClassTag Then
                    ' Rows are fetched only for classifications that pass the left filter; the
                    ' others still appear in the combo.
                    configRows = DirectCast(Main.ptApplication.BTRemotingClient, BTRemotingClient).GetConfigRows(configStrTag)

                    '--- add to dictionary for the configName autocomplete combo
                    Dim addedRowsDic As New HashSet(Of String)
                    For Each cfgRow As CConfiguration.CConfigurationRow In configRows
                        ' bChk is True for the product group, so its rows bypass the category
                        ' test.
                        If (bChk OrElse cfgRow.category.Contains("ROUTE")) Then
                            'Exclude Conifgs that combine Category and Tag (such as BTLP)
                            'Validate by person: (should match exactly and any matched login person name): 1-full, 2-i, 3-none)
                            Dim keyName As String = (cfgRow).symbolName & "-" & cfgRow.category & "-" & cfgRow.tag
                            Dim ConfigValueDisplayThisPerson As String = Nothing
                            Dim ConfigValueDisplayLevel As String = Nothing

                            ' Stays True in the all-configs view, so every row that passes the
                            ' category test is shown with its own person number as level.
                            Dim filterPersonNumberMatches As Boolean = True

                            'no filter by person. Apply filter to office and combo. 
                            If rdoViewPer.Checked And addedRowsDic.Contains(keyName) = False Then

                                Dim defaultNoSetValues As String
                                'level 0   = LP or BTVP off & everything revert
                                'level "i" = another user has sessions logged in 
                                'level 1   = this user
                                'level > 1  = "full" 
                                '  Route_enabled = 0 = off
                                'disabled = DISABLED, ENABLED or disable or blank
                                'ROUTE_ENABLED is LP Connection State: DISABLED, ENABLED, or disabled, Pause and unpause commands

                                If (cfgRow).category = "ROUTE_ENABLED" Then
                                    defaultNoSetValues = "DISABLED"
                                Else
                                    defaultNoSetValues = "0"
                                End If
                                ' CInt needs a numeric account string; a non-numeric office or
                                ' person throws here and the outer Catch logs it, leaving the grid
                                ' empty.
                                ConfigValueDisplayThisPerson = Main.ptApplication.BTRemotingClient.Configuration.GetConfigurationDisplay(CInt(account_number),
                                    (cfgRow).symbolName, cfgRow.category, (cfgRow).tag, defaultNoSetValues)
                                ' A Nothing display result hides the row for this account.
                                If ConfigValueDisplayThisPerson Is Nothing Then
                                    filterPersonNumberMatches = False
                                End If
                                ' In the per-account view the level column shows the account
                                ' number instead of the row's person number.
                                ConfigValueDisplayLevel = account_number
                            ElseIf rdoViewPer.Checked Then
                                filterPersonNumberMatches = False
                            End If

                            ' HashSet.Add ignores duplicates, so it is safe to call this on every
                            ' pass.
                            addedRowsDic.Add(keyName)
                            If filterPersonNumberMatches Then

                                '--- add to dictionary for the configName autocomplete combo
                                'tag is the Symbol name or "lp id".
                                Dim ConfigName As String
                                ' Product rows are named by their tag, LP rows by their category;
                                ' the same name feeds the right combo and the config-name filter.
                                If bChk Then
                                    ConfigName = cfgRow.tag
                                Else
                                    ConfigName = cfgRow.category
                                End If
                                'this should not happen any more, BTLP is dead
                                If ConfigName.Contains("BTLP") Then Continue For
                                ' Names are added before the config-name filter is applied, so the
                                ' right combo keeps offering every name for the current
                                ' classification.
                                If sl.ContainsKey(ConfigName) = False Then
                                    sl.Add(ConfigName, New Models.PTListItem(Of String)(ConfigName, ConfigName))


                                End If
                                If m_filterConfigName = "ALL" Or m_filterConfigName = ConfigName Then
                                    Dim ptdr As New PTGridRow
                                    ' ixAdd counts only rows actually added, so "ix" runs 0, 1, 2…
                                    ' across all classifications in this rebuild.
                                    ptdr("ix") = ixAdd
                                    Dim upd As PTGridRow = getUpdateData(ixAdd, cfgRow, autoCompleteClassItem, ConfigName, ConfigValueDisplayThisPerson, ConfigValueDisplayLevel)
                                    dataList.Add(New Controls.PTGridDEView.bulkMatchUpdateData(ptdr, upd, True))
                                    ixAdd += 1
                                End If 'filter by config type 
                            End If 'filterPersonNumberMatches
                        End If 'bChk filter
                    Next
                End If
            Next
            ' Both combos are refilled on the UI thread, classifications first; m_initializing is
            ' still True, so their change handlers do nothing.
            If Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.InvokeRequired Then
                Me.TopLevelControl.Invoke(New dlgInitCbo(AddressOf InitCboClass), slClassifications)
                Me.TopLevelControl.Invoke(New dlgInitCbo(AddressOf InitCboCategories), sl)
            Else
                InitCboClass(slClassifications)
                InitCboCategories(sl)
            End If
            ' The bulk merge runs before the sort, so the sort applies to the full set of rows.
            PtGridView.MergeData(dataList, True)

            ' Rows group by classification key, then config name, level and symbol, all ascending.
            PtGridView.SetSort(New Dictionary(Of String, String) From {{"key", "ASC"}, {"col.cfg.configuration", "ASC"}, {"col.cfg.level", "ASC"}, {"lbl.symbol.titlecase", "ASC"}})
        Catch ex2 As Exception
            mMsgBox.LogErrorMsg("InitializeTheRows error", ex2)
        Finally
            ' Cleared whether or not the rebuild succeeded, so the combo handlers respond again
            ' afterwards.
            m_initializing = False
        End Try
    End Sub
    Private Delegate Sub dlgInitCbo(ByVal sl As SortedList(Of String, Models.PTListItem(Of String)))

    ''' <summary>
    ''' Styles every cell of a ROUTE_ENABLED row; other rows keep the default appearance.
    ''' </summary>
    Private Sub PtGridView_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridView.CustomDrawCell
        Dim row As System.Data.DataRow = PtGridView.GetDataRow(e.RowHandle)
        Dim lpRow As lpRowStruct = row("lpRowStruct")
        If row("col.cfg.configuration").ToString = "ROUTE_ENABLED" Then
            ' Gray italic when the value lacks "enable" or contains "disable". For example
            ' "DISABLED" matches, while "ENABLED" passes on to the LP state checks.
            If Not row("col.cfg.value").ToString.ToLower.Contains("enable") Or row("col.cfg.value").ToString.ToLower.Contains("disable") Then
                'gray for all the other config combinations
                e.Appearance.ForeColor = Drawing.Color.Gray
                e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Italic)
            ElseIf lpRow.dealerEnabled = 0 Then
                e.Appearance.ForeColor = Drawing.Color.Gray
                e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Italic)
            ElseIf lpRow.serviceReady = 0 Then
                e.Appearance.ForeColor = Drawing.Color.Red
                e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Bold)
            Else
                e.Appearance.ForeColor = Drawing.Color.Green
                e.Appearance.Font = PTGridDEBandedGridViewBase.StyledFont(e.Appearance.Font, FontStyle.Regular)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds one grid row's values; the override arguments are non-null only in the per-account
    ''' view.
    ''' </summary>
    Private Function getUpdateData(ByVal ix As Int32, ByRef cfgRow As CConfiguration.CConfigurationRow,
                                   ByVal ClassificationItem As Models.PTListItem(Of String),
                                   ByVal ConfigurationName As String, ByVal overrideValue As String, ByVal overrideLevel As String) As PTGridRow
        Dim vals As New PTGridRow
        Dim autoLpID As Integer
        Dim glp As New lpRowStruct
        Try
            ' Product rows have non-numeric tags, so the parse or lookup fails silently and glp
            ' stays a default structure.
            autoLpID = CInt(cfgRow.tag)
            glp = m_hashLP_byLPID(autoLpID)
        Catch ex As Exception
        End Try
        Dim levelTooltipTxt As String = ""
        ' The tooltip reports the LP's up/down and on/off state only for route rows; other rows
        ' get an empty string.
        If ConfigurationName = "ROUTE_ENABLED" Then
            levelTooltipTxt = ClassificationItem.display & "  " & mStrings.GetValue("col.lp.connection.status") & ": "
            If glp.serviceReady = 0 Then
                levelTooltipTxt &= mStrings.GetValue("status.lp.down")
            Else
                levelTooltipTxt &= mStrings.GetValue("status.lp.up")
            End If
            levelTooltipTxt &= "  " & mStrings.GetValue("col.lp.route.status") & ": "
            If glp.dealerEnabled = 0 Then
                levelTooltipTxt &= mStrings.GetValue("status.lp.off")
            Else
                levelTooltipTxt &= mStrings.GetValue("status.lp.on")
            End If
        End If
        vals("ix") = ix
        vals("configValueTooltip") = levelTooltipTxt
        vals("tag") = cfgRow.tag
        ' The classification key, not its display text, goes into "key", so sorting groups rows by
        ' LP id key or product group.
        vals("key") = ClassificationItem.value
        vals("lpRowStruct") = glp
        vals("col.cfg.classification") = ClassificationItem.display
        ' The level comes from the row's person number unless a per-account level was given.
        If overrideLevel Is Nothing Then
            vals("col.cfg.level") = cfgRow.personNumber.ToString
        Else
            vals("col.cfg.level") = overrideLevel
        End If
        ' Rows without a symbol leave the symbol cell unset.
        If cfgRow.symbolName IsNot Nothing Then vals("lbl.symbol.titlecase") = cfgRow.symbolName
        vals("col.cfg.configuration") = ConfigurationName
        ' The value comes from the row's own display value unless an account-resolved value was
        ' given.
        If overrideValue Is Nothing Then
            vals("col.cfg.value") = cfgRow.displayConfigValue
        Else
            vals("col.cfg.value") = overrideValue
        End If

        Return vals
    End Function
    ''' <summary>
    ''' Columns are created before the account selector and event hooks, so an early update finds
    ''' the grid ready.
    ''' </summary>
    Private Sub DoOnCreate()
        CreateGridColumns()
        InitializeAccountSelector(AccountSelector, ToolTip)
        m_accountManager = AccountSelector.AccountManager
        ' Both LP and general configuration changes trigger a full rebuild through OnUpdate.
        AddHandler Main.ptApplication.OnLPConfigurationUpdate, AddressOf OnUpdate
        AddHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnUpdate
    End Sub
    ''' <summary>
    ''' First fill of the grid, using any initial LP filter stored by the constructor.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        AdjustControlPositions()
        InitializeTheRows(Nothing)
    End Sub

    ''' <summary>
    ''' Relabels the controls and rebuilds, so the combos' "ALL" entry and classification labels
    ''' pick up the new language.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Try
            Me.UpdateCursor(Cursors.WaitCursor)

            btnUpdatePersonView.Text = mStrings.GetValue("button.update")
            Label1.Text = mStrings.GetValue("lbl.filter.by.classification")
            Label2.Text = mStrings.GetValue("lbl.filter.by.configuration")
            rdoViewAll.Text = mStrings.GetValue("lbl.view.all.configs")
            rdoViewPer.Text = mStrings.GetValue("lbl.view.for.account")

            InitializeTheRows(Nothing)

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormConfiguration.UpdateLanguage")
        Finally
            Me.UpdateCursor(Cursors.Default)
        End Try

        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Clears the cancel flag in the form settings before closing the associated dock window, then
    ''' logs the close.
    ''' </summary>
    Private Sub CloseDockWindow()
        If Me.Tag IsNot Nothing AndAlso TypeOf Me.Tag Is FormSettings Then
            If DirectCast(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then
                CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
                DirectCast(Me.Tag, FormSettings).AssociatedDockWindow.Close()
                Models.Application.ApplicationModel.Logger.WriteToLog(Me.GetType.ToString & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.INFO)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignores changes made by InitComboBox during a rebuild; user picks store the new key and
    ''' reload.
    ''' </summary>
    Private Sub cboLP_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboClassifications.SelectedIndexChanged
        If m_initializing Then Return
        m_filterClassification = CType(cboClassifications.SelectedItem, PTListItem(Of String)).value
        InitializeTheRows(Nothing)
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        InitializeTheRows(Nothing)
    End Sub

    ''' <summary>
    ''' Switching to the per-account view only clears the grid; rows load when the update button is
    ''' pressed.
    ''' </summary>
    Private Sub rdoViewPer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoViewPer.CheckedChanged
        If rdoViewPer.Checked Then
            AccountSelector.Enabled = True
            btnUpdatePersonView.Enabled = True
            PtGridView.DataClear(False)
        Else
            btnUpdatePersonView.Enabled = False
            AccountSelector.Enabled = False
        End If
    End Sub
    Private Sub rdoViewAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoViewAll.CheckedChanged
        ' The all-configs view reloads at once, but only after the grid columns exist.
        If rdoViewAll.Checked = True AndAlso m_gridColumnsCreated Then
            InitializeTheRows(Nothing)
        End If
    End Sub

    Private Sub btnUpdatePersonView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdatePersonView.Click
        InitializeTheRows(Nothing)
    End Sub

    Private Sub cboCategories_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCategories.SelectedIndexChanged
        If m_initializing Then Return
        Dim selectKey As String = CType(cboCategories.SelectedItem, PTListItem(Of String)).value

        ' Reselecting the current name returns early, skipping a needless rebuild.
        If m_filterConfigName = selectKey Then Return
        m_filterConfigName = selectKey
        InitializeTheRows(Nothing)
    End Sub

    Private Delegate Sub AnyConfigChangeDelegate()

    Private Sub OnUpdate()
        ' Events arriving before the window handle exists or after disposal are ignored.
        If IsHandleCreated AndAlso Not IsDisposed Then
            Models.Application.ApplicationModel.Logger.WriteToLog("PTFormConfiguration_OnUpdate", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.INFO)
            InitializeTheRows(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The tooltip comes from the hidden ConfigValueTooltip column; hovering outside a data row
    ''' shows nothing.
    ''' </summary>
    Private Sub PtGridView_HoverRowCell(sender As Object, e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PtGridView.HoverRowCell
        Dim row As System.Data.DataRow = PtGridView.GetDataRow(e.rowHandle)
        If row Is Nothing Then Return
        e.tooltipText = row("ConfigValueTooltip").ToString
    End Sub

End Class
End Namespace
