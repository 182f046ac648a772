' Lets the user pick a report category, a report type, a person or office and a date coverage,
' builds a report query URL from them and shows the result either in the WebView2 control
' ptWebBrowser or, when no WebView2 environment exists, in a TextWebView2 put in its place.
' Picking a category binds the types, and picking a type binds the coverages; each change resets
' the downstream selection fields and calls SetVisibility to set up the account selector.
' ButtonUpdate validates the choices, GetURL builds the query and NavigateToReportURL starts the
' load and RequestTimer. NavigationCompleted, RequestTimer_Tick or Cancel then ends the request
' through EnableButtons. When contractSpecification is set, the form runs category "1" / report
' "8" for the current user, and it locks the selectors whenever that category and report exist.
Imports System.ComponentModel
Imports BridgeTraderInterfaces
Imports ProTrader.Base.PTReports
Imports ProTrader.Main
Imports ProTrader.Base
Imports Models
Imports Microsoft.Web.WebView2.Core

Namespace Forms
Public Class PTFormReports
    Inherits PTFormFilterDetail

#Region "Fields"
    ''' <summary>
    ''' Taken from AccountSelector in DoOnCreate. SetVisibility configures it per category, and
    ''' GetURL reads the chosen person or office from it.
    ''' </summary>
    Private mAccountManager As Utilities.PTAccountSelectorManager
    ''' <summary>
    ''' Makes the one-time CoreWebView2 setup in ptWebBrowser_NavigationStarting run only once per
    ''' form.
    ''' </summary>
    Private m_initializedCoreWebview2 As Boolean = False
    Private mProgressPercentage As Integer
    Private mProgressText As String
    ''' <summary>
    ''' Current report and category. A category change clears both, and a type change clears only
    ''' the report. UpdateLanguage re-reads both from the combos, because its rebinding runs with
    ''' the change handlers detached.
    ''' </summary>
    Private mSelectedReport As PTReport
    Private mSelectedCategory As PTReportCategory
    Private mAxWebBrowserScrollBug As Integer = 1
    ''' <summary>
    ''' Fixed-report mode, set through contractSpecification before the form loads. It is read by
    ''' OnLoadCore, InitializeControls, GetURL, DefaultTitle and the first VisibleChanged.
    ''' </summary>
    Private mRunContractSpecification As Boolean
    ''' <summary>
    ''' Makes the body of PTFormReports_VisibleChanged run only on the first visibility change.
    ''' </summary>
    Private mFormReportActivated As Boolean = False

    ''' <summary>
    ''' Title of the last finished page that was not "about:blank". NavigationCompleted re-enables
    ''' the buttons only when a load ends with a title that differs from a non-empty remembered one.
    ''' A new report request resets it to "".
    ''' </summary>
    Dim mPreviousLocationName As String
    ''' <summary>
    ''' URL to open when the form loads. ptWebBrowser_NewWindow fills it for a form it creates from
    ''' a link.
    ''' </summary>
    Private mHyperlink As String
    ''' <summary>
    ''' URL of the request in flight, or "" when none is running. ClearBrowser and
    ''' ButtonUpdateEnabled(True) clear it, and AlertBrowserError reads it for its message.
    ''' </summary>
    Private mReportURL As String
    ' Shows the report's text in the browser's place where no WebView2 browser can be made.
    Private WithEvents mTextBrowser As WebView2Text.TextWebView2
#End Region

#Region "Initialization"
    ''' <summary>
    ''' InitializeComponent must run before DoOnCreate, since DoOnCreate moves and configures
    ''' designer controls (PanelBrowser, ptWebBrowser, AccountSelector, WaitControl).
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        InitializeComponent()

        DoOnCreate()
    End Sub
    ''' <summary>
    ''' Must be set before the form loads to take effect. With it set, the title, the initial
    ''' category and the URL's person number all change.
    ''' </summary>
    Public Property contractSpecification As Boolean
        Set(value As Boolean)
            mRunContractSpecification = value
        End Set
        Get
            Return mRunContractSpecification
        End Get
    End Property
    ''' <summary>
    ''' When non-empty at load, OnLoadCore navigates to it after any contract run, so its page
    ''' replaces the contract report.
    ''' </summary>
    Public Property hyperlink() As String
        Set(ByVal value As String)
            mHyperlink = value
        End Set
        Get
            Return mHyperlink
        End Get
    End Property

    ''' <summary>
    ''' Resets all three combos, caps the date at the server's current time and starts in "current"
    ''' mode. It then picks the first category, or, in contract mode, category "1" with report "8".
    ''' </summary>
    Private Sub InitializeControls()
        cboCategory.SelectedIndex = -1
        cboDateCoverage.SelectedIndex = -1
        cboType.SelectedIndex = -1

        DateTimePicker.MaxDate = Main.ptApplication.GetServerTime()

        ' Calling the click handler directly sets Current checked, Close unchecked, and disables
        ' the date picker.
        RadioButtonCurrent_Click(Me, Nothing)


        ClearBrowser()

        ' In contract mode, category "1" counts as listed only if a combo item's display text
        ' equals its name. Categories that BindCategoriesDropDown hides as hidden are not in the
        ' list.
        If (cboCategory.Items.Count > 0) Then
            If mRunContractSpecification Then
                Dim _contractReportCategory As PTReportCategory = main.ptApplication.reportsInfo.GetCategory("1")
                Dim _item As PTListItem(Of PTReportCategory) = Nothing

                For Each i As PTListItem(Of PTReportCategory) In cboCategory.Items
                    If _contractReportCategory.name = i.display Then
                        _item = New PTListItem(Of PTReportCategory)(_contractReportCategory, _contractReportCategory.name)
                        Exit For
                    End If
                Next

                ' If the contract category is not among the listed (non-hidden) categories, the
                ' first listed category is used instead, and with no contract report in it no type
                ' is set.
                If _item Is Nothing Then

                    _item = cboCategory.Items(0)
                    _contractReportCategory = _item.valueObject
                End If

                cboCategory.Text = _contractReportCategory.name

                ' If the chosen category has no report "8", the null-conditional gives Nothing, so
                ' no type name is set.
                cboType.Text = _contractReportCategory.GetReport("8")?.name



            Else
                ' Selecting index 0 raises cboCategory_SelectedIndexChanged, which binds the
                ' types, selects the first one and so binds the coverages in turn.
                cboCategory.SelectedIndex = 0
            End If

        End If

        If mAccountManager.Visible = False Then
            mAccountManager.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Only forgets the request URL. The page already shown in the browser stays.
    ''' </summary>
    Private Sub ClearBrowser()
        mReportURL = ""
    End Sub
    ''' <summary>
    ''' Enables each combo only when the one above it has a selection, then shapes the account
    ''' selector by the category's role flags. canResetCustomer is False after a type change, so a
    ''' person typed in for admin-employee, office-employee or customer categories is kept.
    ''' </summary>
    Private Sub SetVisibility(Optional ByVal canResetCustomer As Boolean = True)
        Try
            Dim categoryIsSelected As Boolean = False
            Dim typeIsSelected As Boolean = False

            If cboCategory.SelectedIndex >= 0 Then
                categoryIsSelected = True
            End If

            ' cboType.Enabled is read before the next lines update it. Right after a first
            ' category pick, cboType was still disabled, so the date coverage stays disabled until
            ' a later call.
            If cboType.Enabled And cboType.SelectedIndex >= 0 Then
                typeIsSelected = True
            End If

            cboType.Enabled = categoryIsSelected
            cboDateCoverage.Enabled = typeIsSelected


            If mSelectedCategory Is Nothing Then Return

            Dim defaultPerson As String = ""

            If Not mSelectedReport Is Nothing Then defaultPerson = mSelectedReport.defaultPersonNumber

            mAccountManager.PersonType = mSelectedCategory.personType

            ' The role flags are tested in this order and only the first true one applies. A
            ' category with none of them leaves the selector as it was.
            If mSelectedCategory.isAdmin Then
                mAccountManager.OfficeIsVisible = False
                mAccountManager.PersonIsTextBox = True
                mAccountManager.PersonIsVisible = True
                mAccountManager.SelectedPerson = defaultPerson

            ElseIf mSelectedCategory.isAdminEmployee Then
                mAccountManager.OfficeIsVisible = False
                mAccountManager.PersonIsTextBox = True
                mAccountManager.PersonIsVisible = True
                If canResetCustomer Then
                    mAccountManager.SelectedPerson = defaultPerson
                End If
            ElseIf mSelectedCategory.isOffice Then
                mAccountManager.OfficeIsVisible = True
                mAccountManager.PersonIsTextBox = False
                mAccountManager.PersonIsVisible = False
                ' An office category replaces the selected office only when the report supplies a
                ' default number.
                If defaultPerson <> "" Then
                    mAccountManager.SelectedOffice = defaultPerson
                End If
            ElseIf mSelectedCategory.isOfficeEmployee Then
                mAccountManager.OfficeIsVisible = False
                mAccountManager.PersonIsTextBox = True
                mAccountManager.PersonIsVisible = True

                If canResetCustomer Then
                    mAccountManager.SelectedPerson = defaultPerson
                End If
            ElseIf mSelectedCategory.isCustomer Then
                ' Customer categories show the office list only to admin or admin-employee users.
                ' The person is a text box only when a customer user is the report's default
                ' person. The line below can later re-enable the person field.
                mAccountManager.OfficeIsVisible = PTUser.currentUser.isAdmin Or PTUser.currentUser.isAdminEmployee
                mAccountManager.PersonIsTextBox = PTUser.currentUser.isCustomer AndAlso PTUser.currentUser.ID = defaultPerson
                mAccountManager.PersonIsVisible = True
                mAccountManager.PersonIsEnabled = False
                If canResetCustomer Then
                    mAccountManager.SelectedPerson = defaultPerson
                End If
            End If

            SetPersonOfficeLabel()


            ' Editing the number is allowed only when the report permits it, and customer users
            ' never get an editable person field.
            If mSelectedReport Is Nothing Then Return

            If mAccountManager.OfficeIsVisible Then
                mAccountManager.OfficeIsEnabled = mSelectedReport.allowEnterPersonNumber
            End If

            If mAccountManager.PersonIsVisible Then
                mAccountManager.PersonIsEnabled = mSelectedReport.allowEnterPersonNumber And Not PTUser.currentUser.isCustomer
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A category with none of the role flags leaves the label as set before, such as the generic
    ''' text from UpdateLanguage.
    ''' </summary>
    Private Sub SetPersonOfficeLabel()
        If Not mSelectedCategory Is Nothing Then

            If (mSelectedCategory.isAdmin) Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.admin")
            ElseIf (mSelectedCategory.isAdminEmployee) Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.admin.employee")
            ElseIf (mSelectedCategory.isOffice) Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.office")
            ElseIf (mSelectedCategory.isOfficeEmployee) Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.office.employee")
            ElseIf (mSelectedCategory.isCustomer) Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.customer")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the report query from the selections. It needs mSelectedCategory, mSelectedReport and
    ''' a selected coverage item; if any is missing, a member access throws and the caller's Catch
    ''' reports it. An empty return makes NavigateToReportURL load nothing and re-enable the
    ''' buttons.
    ''' </summary>
    Private Function GetURL() As String
        Dim personOrOfficeNumber As String

        ' Contract mode always reports on the current user's ID and ignores the selector.
        If mRunContractSpecification Then
            personOrOfficeNumber = PTUser.currentUser.ID
        Else
            If mSelectedCategory.isOffice Then
                personOrOfficeNumber = mAccountManager.SelectedOffice
            Else
                personOrOfficeNumber = mAccountManager.SelectedPerson
            End If

            ' Not Customer && Not Admin 
            If Not PTUser.currentUser.isCustomer AndAlso Not mSelectedCategory.isAdmin AndAlso String.IsNullOrEmpty(personOrOfficeNumber) Then
                mMsgBox.ErrorMsg("error.value.is.required")
                Return String.Empty
            End If
        End If

        Dim _coverage As BridgeTraderReportCoverages = DirectCast(cboDateCoverage.SelectedItem, PTListItem(Of BridgeTraderReportCoverages)).valueObject

        Return Main.ptApplication.reportsInfo.GetQueryString(mSelectedCategory.id.ToString(), mSelectedReport.id.ToString(), personOrOfficeNumber, _coverage, RadioButtonClose.Checked, DateTimePicker.Value)
    End Function

#End Region
    ''' <summary>
    ''' Starts a report request. It disables the buttons, so only Cancel stays active, arms
    ''' RequestTimer with the reports timeout and points whichever browser is in use at the URL. The
    ''' load runs on after this returns; NavigationCompleted or RequestTimer_Tick finishes it.
    ''' </summary>
    Private Sub NavigateToReportURL(ByVal URL As String, Optional ByVal clearPreviousLocation As Boolean = False)
        ClearBrowser()
        If clearPreviousLocation Then
            mPreviousLocationName = ""
        End If
        ' Raised even when the URL is empty. The matching RaiseOnAfterGetURL comes from
        ' NavigationCompleted.
        PTInternet.RaiseOnBeforeGetURL()

        If Not String.IsNullOrEmpty(URL) Then
            mReportURL = URL
            EnableButtons(False)
            RequestTimer.Interval = Main.ptApplication.bridgeTrader.TimeoutReports
            RequestTimer.Enabled = True
            If mTextBrowser IsNot Nothing Then
                mTextBrowser.Source = New Uri(PTInternet.GetUniqueURL(URL))
            Else
                ptWebBrowser.Source = New Uri(PTInternet.GetUniqueURL(URL))
            End If
        Else
            EnableButtons(True)
        End If
    End Sub

    ''' <summary>
    ''' Runs report "8" of category "1" without the combos. If either is missing it returns
    ''' silently, and the selection fields keep their old values.
    ''' </summary>
    Private Sub RunContractSpecification()

        Try

            Dim _contractReportCategory As PTReportCategory = main.ptApplication.reportsInfo.GetCategory("1")
            If _contractReportCategory Is Nothing Then Return

            Dim _contractReport As PTReport = _contractReportCategory.GetReport("8")
            If _contractReport Is Nothing Then Return

            mSelectedCategory = _contractReportCategory
            mSelectedReport = _contractReport

            Cursor = Cursors.WaitCursor


            NavigateToReportURL(GetURL, True)

            ' The cursor is restored as soon as the load starts, not when it ends.
            Cursor = Cursors.Default
        Catch ex As Exception
            CancelOperationUI()
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

#Region "Overrides"
    Protected Overloads Overrides ReadOnly Property DefaultTitle() As String
        Get
            If mRunContractSpecification Then
                Return mStrings.GetValue("ttip.tool.bar.button.report.contract.spec")
            End If

            Return mStrings.GetValue("title.reports")
        End Get
    End Property
    ''' <summary>
    ''' Chooses the browser. Without a WebView2 environment, a TextWebView2 replaces ptWebBrowser in
    ''' PanelBrowser and is initialised at once. Otherwise the CoreWebView2 start is requested
    ''' without waiting, and InitializeWebView2 for ptWebBrowser is left to its first
    ''' NavigationStarting.
    ''' </summary>
    Private Sub DoOnCreate()
        If Main.ptApplication.WV2Environment Is Nothing Then
            ' No WebView2 browser can be made here (under Mono): the stand-in takes its place.
            mTextBrowser = New WebView2Text.TextWebView2 With {.Dock = DockStyle.Fill}
            Main.ptApplication.InitializeWebView2(mTextBrowser)
            PanelBrowser.Controls.Remove(ptWebBrowser)
            PanelBrowser.Controls.Add(mTextBrowser)
        Else
            ptWebBrowser.EnsureCoreWebView2Async(Main.ptApplication.WV2Environment)
        End If
        InitializeAccountSelector(AccountSelector, ToolTip)
        mAccountManager = AccountSelector.AccountManager
        With mAccountManager
            .SelectedPerson = ""
            .SelectedValue = ""
            .ShowAllPersonItemForUnselectedOffice = False
        End With
        ' The wait animation stays hidden here; ButtonUpdateEnabled starts and stops it with each
        ' request.
        With WaitControl
            .imgList = ImageList
            .BackgroundImage = Nothing
            .Visible = False
        End With
    End Sub
    ''' <summary>
    ''' UpdateLanguage binds the combos before InitializeControls resets and reselects them. The
    ''' contract run and then the hyperlink may each start a load. The contract lock comes after
    ''' SetVisibility, because SetVisibility would otherwise re-enable cboType.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        UpdateLanguage()

        InitializeControls()

        ButtonPrint.Enabled = False
        ButtonCancel.Enabled = False

        Cursor = Cursors.Default

        If mRunContractSpecification Then RunContractSpecification()
        If Not hyperlink = "" Then NavigateToReportURL(hyperlink)

        SetVisibility()

        If mRunContractSpecification Then
            cboCategory.Enabled = False
            cboType.Enabled = False
            AccountSelector.Enabled = False
        End If

        MyBase.OnLoadCore()
    End Sub
    ''' <summary>
    ''' Checks category, type, person (only when that field is visible) and coverage in that order.
    ''' Each failure re-enables the buttons and returns before any load starts.
    ''' </summary>
    Private Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        Try
            EnableButtons(False)

            If mRunContractSpecification Then
                RunContractSpecification()
                Return
            End If

            If cboCategory.SelectedIndex < 0 Then
                mMsgBox.ErrorMsg("error.value.is.required")
                EnableButtons(True)
                cboCategory.Focus()
                Return
            End If


            If cboType.SelectedIndex < 0 Then
                mMsgBox.ErrorMsg("error.value.is.required")
                EnableButtons(True)
                cboType.Focus()
                Return
            End If

            If mAccountManager.PersonIsVisible AndAlso Not AccountSelector.Validateperson(False) Then
                EnableButtons(True)
                Return
            End If

            If cboDateCoverage.SelectedIndex < 0 Then
                mMsgBox.ErrorMsg("error.value.is.required")
                EnableButtons(True)
                cboDateCoverage.Focus()
                Return
            End If

            Cursor = Cursors.WaitCursor
            NavigateToReportURL(GetURL, True)

            Cursor = Cursors.Default
        Catch ex As Exception
            CancelOperationUI()
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        CancelOperationUI()
        ClearBrowser()
    End Sub
    ''' <summary>
    ''' Stops both browsers. EnableButtons(True) then also stops RequestTimer and clears mReportURL,
    ''' so a late timer tick has nothing to report.
    ''' </summary>
    Protected Overrides Sub CancelOperationUI()
        Cursor = Cursors.Default
        ptWebBrowser.Stop()
        mTextBrowser?.Stop()
        EnableButtons(True)
    End Sub
#End Region

#Region "UI"
    ''' <summary>
    ''' Print and Update follow bEnable, and Cancel gets the opposite, so while a request runs only
    ''' Cancel is usable.
    ''' </summary>
    Private Sub EnableButtons(ByVal bEnable As Boolean)
        ButtonPrint.Enabled = bEnable
        ButtonCancel.Enabled = Not bEnable
        ButtonUpdateEnabled(bEnable)
    End Sub
    Private Enum ReportTime
        close
        current
    End Enum
    ''' <summary>
    ''' The two radio buttons are kept exclusive by hand. GetURL passes RadioButtonClose.Checked and
    ''' DateTimePicker.Value, and the date can be edited only in Close mode.
    ''' </summary>
    Private Sub RadioButtonClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonClose.Click
        RadioButtonClose.Checked = True
        RadioButtonCurrent.Checked = False
        DateTimePicker.Enabled = True
    End Sub

    Private Sub RadioButtonCurrent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCurrent.Click
        RadioButtonClose.Checked = False
        RadioButtonCurrent.Checked = True
        DateTimePicker.Enabled = False
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Clears both selection fields first, so a failed or empty pick leaves no stale report. The
    ''' Finally runs SetVisibility even after the early Return.
    ''' </summary>
    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        Try
            Cursor = Cursors.WaitCursor

            mSelectedReport = Nothing
            mSelectedCategory = Nothing

            If cboCategory.SelectedIndex < 0 Then
                cboType.ClearControl()
                Return
            End If


            Dim _item As PTListItem(Of PTReportCategory) = DirectCast(cboCategory.SelectedItem, PTListItem(Of PTReportCategory))
            mSelectedCategory = _item.valueObject

            ' Office categories make the selector ignore the person combo's text, unless the
            ' current user is an office employee.
            If mSelectedCategory.isOffice And Not PTUser.currentUser.isOfficeEmployee Then
                AccountSelector.IgnorePersonComboText = True
            Else
                AccountSelector.IgnorePersonComboText = False
            End If

            BindTypesDropDown()

        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            SetVisibility()
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Passes False to SetVisibility, so switching report type keeps a person already entered.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged
        Try
            Cursor = Cursors.WaitCursor

            mSelectedReport = Nothing

            If cboType.SelectedIndex < 0 Then
                cboDateCoverage.ClearControl()
                ToolTip.SetToolTip(cboType, "")
                Return
            End If

            Dim _item As PTListItem(Of PTReport) = DirectCast(cboType.SelectedItem, PTListItem(Of PTReport))
            mSelectedReport = _item.valueObject

            BindDateCoveragesDropDown()

        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            SetVisibility(False)
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reads mReportURL before CancelOperationUI, which clears it through
    ''' ButtonUpdateEnabled(True). Timeouts get the localised timeout text; any other status gets
    ''' its name and HTTP code, for example "ConnectionAborted (0)".
    ''' </summary>
    Private Sub AlertBrowserError(ByVal webError As CoreWebView2WebErrorStatus,
                                  ByVal httpCode As Integer,
                                  ByVal defaultURL As String)

        Dim _URL As String = mReportURL
        If String.IsNullOrEmpty(_URL) Then
            _URL = defaultURL
        End If

        CancelOperationUI()

        Dim errMessage As New System.Text.StringBuilder(mStrings.GetValue("error.report.exception") & ": ")
        Dim ex As New Exception(String.Format("{0} (URL: {1})", webError.ToString(), _URL))
        Select Case webError
            Case CoreWebView2WebErrorStatus.Timeout
                errMessage.Append(mStrings.GetValue("error.report.timeout"))
            Case Else
                errMessage.AppendFormat("{0} ({1})", webError.ToString(), httpCode)
        End Select
        mMsgBox.ErrorMsg("error.technical.difficulties", ex, vbNewLine & vbNewLine & errMessage.ToString)
    End Sub

    ''' <summary>No report came within the reports' timeout: the request ends and the screen says so.</summary>
    Private Sub RequestTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles RequestTimer.Tick
        AlertBrowserError(CoreWebView2WebErrorStatus.Timeout, 0, mReportURL)
    End Sub
    ''' <summary>
    ''' Opens the WebView2 print dialog of ptWebBrowser. Print is enabled only when
    ''' EnableButtons(True) has run.
    ''' </summary>
    Private Sub ButtonPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPrint.Click
        Try
            Cursor = Cursors.WaitCursor
            ptWebBrowser.CoreWebView2.ShowPrintUI()

            Cursor = Cursors.Default

        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both browsers send their completion to the shared NavigationCompleted, so their success and
    ''' failure paths are handled the same way.
    ''' </summary>
    Private Sub ptWebBrowser_NavigationCompleted(ByVal sender As Object, ByVal e As CoreWebView2NavigationCompletedEventArgs) Handles ptWebBrowser.NavigationCompleted
        NavigationCompleted(e.IsSuccess, e.WebErrorStatus, e.HttpStatusCode, ptWebBrowser.CoreWebView2.DocumentTitle, ptWebBrowser.Source)
    End Sub

    Private Sub mTextBrowser_NavigationCompleted(ByVal sender As Object, ByVal e As WebView2Text.TextNavigationCompletedEventArgs) Handles mTextBrowser.NavigationCompleted
        NavigationCompleted(e.IsSuccess, e.WebErrorStatus, e.HttpStatusCode, mTextBrowser.DocumentTitle, mTextBrowser.Source)
    End Sub

    ''' <summary>
    ''' On success it updates mPreviousLocationName and may re-enable the buttons. On failure,
    ''' AlertBrowserError cancels the request and shows the error. Either way it raises
    ''' RaiseOnAfterGetURL, the pair of the Before event.
    ''' </summary>
    Private Sub NavigationCompleted(ByVal isSuccess As Boolean, ByVal webError As CoreWebView2WebErrorStatus, ByVal httpCode As Integer, ByVal documentTitle As String, ByVal source As Uri)
        If isSuccess Then
            If mPreviousLocationName <> "" And mPreviousLocationName <> documentTitle Then
                EnableButtons(True)
            End If

            If Not documentTitle.Equals("about:blank") Then
                mPreviousLocationName = documentTitle
            End If
        Else
            AlertBrowserError(webError, httpCode, source.ToString())
        End If

        PTInternet.RaiseOnAfterGetURL()
    End Sub

    ''' <summary>
    ''' CoreWebView2 exists by the first navigation, so the new-window hook and InitializeWebView2
    ''' are attached here once.
    ''' </summary>
    Private Sub ptWebBrowser_NavigationStarting(ByVal sender As Object, ByVal e As CoreWebView2NavigationStartingEventArgs) Handles ptWebBrowser.NavigationStarting
        If Not m_initializedCoreWebview2 Then
            AddHandler ptWebBrowser.CoreWebView2.NewWindowRequested, AddressOf ptWebBrowser_NewWindow
            Main.ptApplication.InitializeWebView2(ptWebBrowser)
            m_initializedCoreWebview2 = True
        End If

        PTInternet.RaiseOnBeforeGetURL()
    End Sub

    ''' <summary>
    ''' Stopping RequestTimer keeps a timeout alert from appearing after the form has closed.
    ''' </summary>
    Private Sub PTFormReports_FormClosing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.FormClosing
        Try
            ptWebBrowser.Stop()
            mTextBrowser?.Stop()
            RequestTimer.Enabled = False
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

#End Region

#Region "Language"

    ''' <summary>
    ''' Rebinds the combos in the new language at their old indices. The change handlers are
    ''' detached meanwhile, so rebinding neither clears the selection fields nor re-runs
    ''' SetVisibility. For example, indices 2/1/0 come back as 2/1/0 with translated coverage texts.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        LabelCategory.Text = mStrings.GetValue("lbl.reports.category")
        LabelDate.Text = mStrings.GetValue("lbl.reports.date")
        LabelDateCoverage.Text = mStrings.GetValue("lbl.reports.date.coverate")
        ' Generic label; SetPersonOfficeLabel below replaces it when a category with a role flag
        ' is selected.
        LabelPersonOffice.Text = mStrings.GetValue("lbl.reports.person.office")
        LabelType.Text = mStrings.GetValue("lbl.reports.type")
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        RadioButtonClose.Text = mStrings.GetValue("lbl.reports.time.close")
        RadioButtonCurrent.Text = mStrings.GetValue("lbl.reports.time.current")
        ToolTip.SetToolTip(ButtonPrint, mStrings.GetValue("ttip.button.print"))

        Dim _lastCategoryIndex As Integer = cboCategory.SelectedIndex
        Dim _lastTypeIndex As Integer = cboType.SelectedIndex
        Dim _lastDateCoverageIndex As Integer = cboDateCoverage.SelectedIndex

        RemoveHandler cboCategory.SelectedIndexChanged, AddressOf cboCategory_SelectedIndexChanged
        RemoveHandler cboType.SelectedIndexChanged, AddressOf cboType_SelectedIndexChanged

        BindCategoriesDropDown(_lastCategoryIndex)

        mSelectedCategory = DirectCast(cboCategory.SelectedItem, PTListItem(Of PTReportCategory))?.valueObject

        SetPersonOfficeLabel()

        BindTypesDropDown(_lastTypeIndex)

        mSelectedReport = DirectCast(cboType.SelectedItem, PTListItem(Of PTReport))?.valueObject

        BindDateCoveragesDropDown(_lastDateCoverageIndex)

        AddHandler cboCategory.SelectedIndexChanged, AddressOf cboCategory_SelectedIndexChanged
        AddHandler cboType.SelectedIndexChanged, AddressOf cboType_SelectedIndexChanged

        MyBase.UpdateLanguage()
    End Sub

#Region "Bind controls"

    ''' <summary>
    ''' Hidden categories are skipped, so indices, including the one UpdateLanguage restores, count
    ''' only the listed categories.
    ''' </summary>
    Private Sub BindCategoriesDropDown(Optional ByVal selectedIndex As Integer = 0)
        Dim _items As New List(Of PTListItem(Of PTReportCategory))
        For Each _category As PTReportCategory In Main.ptApplication.reportsInfo.categories
            If Not _category.hidden Then
                _items.Add(New PTListItem(Of PTReportCategory)(_category, _category.name))
            End If

        Next

        PTListItem(Of PTReportCategory).SetControl(cboCategory, _items, selectedIndex)
    End Sub
    ''' <summary>
    ''' Does nothing without a category, which leaves the previous type items in place.
    ''' </summary>
    Private Sub BindTypesDropDown(Optional ByVal selectedIndex As Integer = 0)
        If mSelectedCategory IsNot Nothing Then
            Dim _items As New List(Of PTListItem(Of PTReport))
            For Each _report As PTReport In mSelectedCategory.reports
                If Not _report.Hidden Then
                    _items.Add(New PTListItem(Of PTReport)(_report, _report.name))
                End If
            Next
            PTListItem(Of PTReport).SetControl(cboType, _items, selectedIndex)
        End If
    End Sub
    ''' <summary>
    ''' Adds only the coverages the report enables, always in the order DTD, MTD, YTD, ITD. For a
    ''' report with only MTD and YTD, index 0 is MTD. The report name is also set as cboType's
    ''' tooltip.
    ''' </summary>
    Private Sub BindDateCoveragesDropDown(Optional ByVal selectedIndex As Integer = 0)
        If mSelectedReport IsNot Nothing Then
            ToolTip.SetToolTip(cboType, mSelectedReport.name)
            Dim _items As New List(Of PTListItem(Of BridgeTraderReportCoverages))
            If mSelectedReport.enableDTD Then _items.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.dtd, mStrings.GetValue("lbl.reports.coverage.date.to.date")))
            If mSelectedReport.enableMTD Then _items.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.mtd, mStrings.GetValue("lbl.reports.coverage.month.to.date")))
            If mSelectedReport.enableYTD Then _items.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.ytd, mStrings.GetValue("lbl.reports.coverage.year.to.date")))
            If mSelectedReport.enableITD Then _items.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.itd, mStrings.GetValue("lbl.reports.coverage.inception.to.date")))
            PTListItem(Of BridgeTraderReportCoverages).SetControl(cboDateCoverage, _items, selectedIndex)

        End If
    End Sub
#End Region

#End Region

#Region "Form Report currently opened"

    ''' <summary>
    ''' Marks the request handled so WebView2 opens no popup of its own. The link opens instead in a
    ''' new docked PTFormReports in the workspace's main group, which loads it in OnLoadCore through
    ''' hyperlink.
    ''' </summary>
    Private Sub ptWebBrowser_NewWindow(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        Try
            e.Handled = True

            Dim _frmReport As New PTFormReports(False, True)
            _frmReport.hyperlink = e.Uri
            _frmReport.workspaceGroup = main.workspace.mainGroup

            Dim chartId As Guid
            chartId = Main.workspace.mainGroup.GetNewFormId()
            Main.workspace.mainGroup.AddForm(_frmReport, GetType(workspace.PTWorkspaceWinReports), chartId)
            Main.mainForm.DisplayForm(_frmReport, chartId)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)

        End Try
    End Sub

#End Region

#Region "Report Cancel Request Method"

    ''' <summary>
    ''' Enabling also ends the request: it clears mReportURL, stops RequestTimer and the wait
    ''' animation. Disabling starts the animation.
    ''' </summary>
    Public Sub ButtonUpdateEnabled(ByVal isEnabled As Boolean)
        ButtonUpdate.Enabled = isEnabled

        If isEnabled Then
            mReportURL = ""
            RequestTimer.Enabled = False
            WaitControl.StopAnimation()
        Else
            WaitControl.StartAnimation()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The reports form takes no symbols for price updates, which matches the empty price-update
    ''' handler below.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)

    End Sub

    ''' <summary>
    ''' The first time visibility changes, a form created by a workspace load in contract mode runs
    ''' the contract report. Print and Cancel are disabled until a request re-enables them.
    ''' </summary>
    Private Sub PTFormReports_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not mFormReportActivated Then
            mFormReportActivated = True
            If mCreatedByWorkspaceLoad And mRunContractSpecification Then RunContractSpecification()


            ButtonPrint.Enabled = False
            ButtonCancel.Enabled = False
        End If
    End Sub


End Class
End Namespace
