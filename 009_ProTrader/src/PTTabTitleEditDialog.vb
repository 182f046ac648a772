Option Explicit On
Option Strict On

Imports ProTrader.Main

''' <summary>
''' Rename dialog whose caption depends on the target type and whose colours follow the workspace
''' window style.
''' </summary>
Public Class PTTabTitleEditDialog

#Region "Member Variables"

    Public Enum TargetType
        Tab
        Window
    End Enum

    ''' <summary>
    ''' Tab is the default when the parameterless constructor is used.
    ''' </summary>
    Dim m_targetType As TargetType = TargetType.Tab
    Dim m_activeDockWindow As Telerik.WinControls.UI.Docking.DockWindow
#End Region

#Region "Events"

    'Handles the OK button.  Closes the form.
    'Currently the OK button is the default button on the form.  This is set at design time.
    '
    Private Sub OK_Button_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles OK_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'Handles the Cancel button.  Closes the form.
    'Currently the Cancel button is the cancel button on the form.  This is set at design time.
    '
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The localized texts are set on Load, replacing the designer texts, and they use the target
    ''' type fixed in the constructor.
    ''' </summary>
    Private Sub PTTabTitleEditDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetLanguage()
    End Sub

    Private Sub SetLanguage()
        If m_targetType = TargetType.Tab Then
            Me.Text = Main.Strings.GetValue("title.tab.title.edit.dialog")
        Else
            Me.Text = Main.Strings.GetValue("title.window.title.edit.dialog")
        End If
        TabTitleEditLabel.Text = Main.Strings.GetValue("lbl.tab.title.edit.form.enter.title")
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads the text box directly, so it returns the current text, whether the dialog ended with
    ''' OK or Cancel.
    ''' </summary>
    Public Property Title() As String
        Get
            Return TabTitleEditTextBox.Text
        End Get
        Set(ByVal value As String)
            Me.TabTitleEditTextBox.Text = value

        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing unless the three-argument constructor is used.
    ''' </summary>
    Public ReadOnly Property ActiveDockWindow() As Telerik.WinControls.UI.Docking.DockWindow
        Get
            Return m_activeDockWindow
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub New()
        Me.New(TargetType.Tab)
    End Sub

    Public Sub New(ByVal editTargetType As TargetType)

        ' Set before InitializeComponent so the target type is already fixed when Load picks the
        ' caption.
        Me.m_targetType = editTargetType
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim window As workspace.PTWindowStyle = Main.workspace.styles.window

        ' Runs after InitializeComponent so these styles override the designer values.
        With window
            Me.Font = .font.toFont
            Me.ForeColor = .font.foreColor.toColor
            Me.BackColor = .backColor.toColor
            Me.OK_Button.BackColor = .buttonBackColor.toColor
            Me.Cancel_Button.BackColor = .buttonBackColor.toColor
        End With
        'set the font for the controls
        Main.ApplySimpleButtonStyle(OK_Button, window)
        Main.ApplySimpleButtonStyle(Cancel_Button, window)
    End Sub

    Public Sub New(ByVal editTargetType As TargetType, ByRef activeDockWindow As Telerik.WinControls.UI.Docking.DockWindow)
        Me.New(editTargetType)
        Me.m_activeDockWindow = activeDockWindow
    End Sub

#End Region

End Class
