' Lets the user choose a workspace template from WPF wizard controls hosted in WinForms element
' hosts. There is one tab for general templates and one for dealer templates, and the dealer tab
' is kept only for dealer users. OnLoadCore fills both wizards from the configured template lists,
' using localized names and icons. Mouse events on either wizard write the same mSelectedTemplate
' field, so the last template clicked on any tab wins. The caller reads selectedTemplate after the
' dialog closes with OK.
Imports System.Text.RegularExpressions
Imports PTPresentation.Views
Imports ProTrader.Controls
Namespace Forms
Partial Public Class PTFormNew
    Inherits PTForm

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        If Not Main.workspace Is Nothing Then
            ' The handler is attached only when a workspace exists, so that captions are
            ' re-applied whenever the language changes.
            AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

    End Sub

    ''' <summary>
    ''' These are two independent wizard instances, but both of them feed the one shared selection
    ''' field below.
    ''' </summary>
    Private WithEvents m_wpfWizardGeneral As NewWorkspaceWizard = New NewWorkspaceWizard()
    Private WithEvents m_wpfWizardDealer As NewWorkspaceWizard = New NewWorkspaceWizard()

    Private mSelectedTemplate As workspace.PTWorkspaceTemplate = Nothing
    ''' <summary>
    ''' This is Nothing until a wizard mouse event picks a template, and it is reset to Nothing on
    ''' Cancel.
    ''' </summary>
    Public ReadOnly Property selectedTemplate() As workspace.PTWorkspaceTemplate
        Get
            Return mSelectedTemplate
        End Get
    End Property

    ''' <summary>
    ''' The blank check comes first, so a blank template is always given the blank label whatever
    ''' its name. The match is trimmed and case-insensitive: for example, " Dealer " becomes
    ''' "dealer" and maps to lbl.template.dealer.titlecase. Names with no match are shown unchanged.
    ''' </summary>
    Private Function GetTemplateName(ByVal template As workspace.PTWorkspaceTemplate) As String
        Dim name As String
        If template.isBlank Then
            name = mStrings.GetValue("lbl.template.blank")
        Else
            Select Case template.name.Trim.ToLower(Globalization.CultureInfo.InvariantCulture)
                Case "default"
                    name = mStrings.GetValue("lbl.template.default")
                Case "dealer_general_summary"
                    name = mStrings.GetValue("lbl.template.dealer.general.summary")
                Case "dealer"
                    name = mStrings.GetValue("lbl.template.dealer.titlecase")
                Case "trading"
                    name = mStrings.GetValue("label.trading.titlecase")
                Case Else
                    name = template.name
            End Select
        End If
        Return name
    End Function


    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.new.workspace")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        SetLanguage()

        ' For non-dealers the dealer tab is removed, and its wizard is never hosted or filled.
        If Not Base.PTUser.currentUser.isDealer Then
            TabControlTemplates.TabPages.Remove(Me.TabPageDealer)
        Else
            ElementHostDealer.Dock = DockStyle.Fill
            ElementHostDealer.Child = m_wpfWizardDealer
        End If

        ElementHostGeneral.Dock = DockStyle.Fill
        ElementHostGeneral.Child = m_wpfWizardGeneral

        Dim template As workspace.PTWorkspaceTemplate
        For Each template In Main.config.workspaceTemplates.general
            ' Every general template gets the general icon unless it is blank, in which case the
            ' blank icon replaces it.
            Dim imageFileName As String = Main.config.imageFileName(Main.config.generalWorkspaceIcon, False)
            If template.isBlank Then
                imageFileName = Main.config.imageFileName(Main.config.blankWorkspaceIcon, False)
            End If
            imageFileName = System.IO.Path.GetFullPath(imageFileName)
            ' Regex.Unescape turns escape sequences stored in the description, such as \n, into
            ' real characters before display.
            m_wpfWizardGeneral.Add(GetTemplateName(template), Regex.Unescape(template.Description), imageFileName, mWindowStyle.font.ToFont, template)
        Next

        If Base.PTUser.currentUser.isDealer Then
            For Each template In Main.config.workspaceTemplates.dealer
                ' Every dealer template shares the same dealer icon.
                m_wpfWizardDealer.Add(GetTemplateName(template), Regex.Unescape(template.Description), System.IO.Path.GetFullPath(Main.config.imageFileName(Main.config.dealerWorkspaceIcon, False)), mWindowStyle.font.ToFont, template)
            Next
        End If
    End Sub

    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        ' The form's own captions are set before the base update runs.
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()
        ButtonOk.Text = mStrings.GetValue("button.ok")
        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        TabPageDealer.Text = mStrings.GetValue("title.dealer")
        TabPageGeneral.Text = mStrings.GetValue("title.general")
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        TabControlTemplates.ApplyXtraControlPageStyle(Main.workspace.styles.radItem)
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            ' Setting DialogResult to None keeps the dialog open after the error, so the user can
            ' still pick a template.
            If mSelectedTemplate Is Nothing Then
                mMsgBox.ErrorMsg("error.value.is.required")
                Me.DialogResult = Windows.Forms.DialogResult.None
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ' Errors are shown to the user rather than passed on, and the dialog stays open.
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Clearing the selection stops a caller from reading a template that was picked before
        ' Cancel.
        mSelectedTemplate = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#Region "Wizard"
    ''' <summary>
    ''' A double-click both selects the template and confirms it, by reusing the OK handler and its
    ''' checks.
    ''' </summary>
    Private Sub m_wpfWizardGeneral_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardGeneral.MouseDoubleClick
        If m_wpfWizardGeneral.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardGeneral.SelectedTemplate.template
            ButtonOk_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' When the click hits no template, only OK is disabled and mSelectedTemplate keeps its earlier
    ''' value.
    ''' </summary>
    Private Sub m_wpfWizardGeneral_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardGeneral.MouseUp
        If m_wpfWizardGeneral.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardGeneral.SelectedTemplate.template
            ButtonOk.Enabled = True
        Else
            ButtonOk.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This works the same as the general wizard handler, writing to the shared selection field.
    ''' </summary>
    Private Sub m_wpfWizardDealer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardDealer.MouseUp
        If m_wpfWizardDealer.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardDealer.SelectedTemplate.template
            ButtonOk.Enabled = True
        Else
            ButtonOk.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' This has the same select-and-confirm behaviour as the general wizard's double-click.
    ''' </summary>
    Private Sub m_wpfWizardDealer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardDealer.MouseDoubleClick
        If m_wpfWizardDealer.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardDealer.SelectedTemplate.template
            ButtonOk_Click(sender, e)
        End If
    End Sub
#End Region

End Class
End Namespace
