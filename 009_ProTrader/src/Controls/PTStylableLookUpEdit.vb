' A DevExpress lookup editor that exposes Models.IComboBox and takes its fonts and colors from the
' workspace window style. It keeps a selected row index next to EditValue. An edit value change
' looks up the index among the repository item's rows. SelectedIndex writes the row's value into
' EditValue, and a flag stops that change from overwriting the index. Changing DataSource,
' DisplayMember or ValueMember runs LookUpEditBindingHelper.FinishSetupLookUpEdit again. Dispose
' removes the style-change subscription made in the constructor.
Imports PT = ProTrader
Imports PTPres = PTPresentation
Imports System.ComponentModel
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports EvtaTro.Tools.Common.UI.DevEx
Imports EvtaTro.Tools.Common.UI.DevEx.Repositories
Imports EvtaTro.Tools.Common.Utilities
Imports DevExpress.XtraEditors.Repository

Namespace Controls
Public Class PTStylableLookUpEdit
    Inherits PTDevxLookUpEdit
    Implements Models.IComboBox

#Region "Static constructors"

    Shared Sub New()
        ' Registration runs before any editor of this type exists, because EditorTypeName returns
        ' the registered name.
        PTRepositoryItemStylableLookUpEdit.RegisterEditor()
    End Sub

#End Region

#Region "Member variable"

    ''' <summary>
    ''' -1 means no row is selected.
    ''' </summary>
    Private m_selectedIndex As Integer = -1
    ''' <summary>
    ''' True only while the SelectedIndex setter is assigning EditValue.
    ''' </summary>
    Private m_settingSelectedIndex As Boolean = False

#End Region

#Region "Constructors"

    'Default constructor
    Public Sub New()
        BindingHelpers.LookUpEditBindingHelper.FinishSetupLookUpEdit(Me)
        UpdateStyle()
        ' The workspace event keeps a reference to this control until Dispose removes the handler.
        AddHandler PT.Main.workspace.OnStyleChange, New PT.workspace.PTWorkspace.OnStyleChangeEventHandler(AddressOf UpdateStyle)
    End Sub

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property EditorTypeName As String
        Get
            Return PTRepositoryItemStylableLookUpEdit.EditorName
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public Shadows ReadOnly Property Properties As PTRepositoryItemStylableLookUpEdit
        Get
            ' TryCast gives Nothing if the base properties object is of another type;
            ' SelectedIndex, Items and UpdateStyle all read through this property.
            Return TryCast(MyBase.Properties, PTRepositoryItemStylableLookUpEdit)
        End Get
    End Property

    Protected Overrides Sub OnEditValueChanged()
        ' The index is found by searching the items for EditValue, and is -1 if no row holds that
        ' value. SelectedIndexChanged is raised on every edit value change, even when the index
        ' stays the same, and before the base EditValueChanged handlers run. When the change comes
        ' from the SelectedIndex setter, that setter stores the index and raises the event instead.
        If Not m_settingSelectedIndex Then
            m_selectedIndex = Properties.GetDataSourceRowIndex(EditValue)
            OnSelectedIndexChanged(EventArgs.Empty)
        End If
        MyBase.OnEditValueChanged()
    End Sub

#End Region

#Region "IComboBoxProperties"

    Public Property DataSource As Object Implements Models.IComboBox.DataSource
        Get
            Return MyBase.Properties.DataSource
        End Get
        Set(value As Object)
            ' Only a different source has an effect. The index is set to -1 before assigning
            ' because it may not fit the new rows, and this setter raises no SelectedIndexChanged.
            If Not Object.Equals(MyBase.Properties.DataSource, value) Then
                m_selectedIndex = -1
                MyBase.Properties.DataSource = value
                BindingHelpers.LookUpEditBindingHelper.FinishSetupLookUpEdit(Me)
            End If
        End Set
    End Property

    Public Property DisplayMember As String Implements Models.IComboBox.DisplayMember
        Get
            Return MyBase.Properties.DisplayMember
        End Get
        Set(value As String)
            ' Assigning the same name does nothing; a real change runs the helper again.
            If MyBase.Properties.DisplayMember <> value Then
                MyBase.Properties.DisplayMember = value
                BindingHelpers.LookUpEditBindingHelper.FinishSetupLookUpEdit(Me)
            End If
        End Set
    End Property

    Public Property ValueMember As String Implements Models.IComboBox.ValueMember
        Get
            Return MyBase.Properties.ValueMember
        End Get
        Set(value As String)
            If MyBase.Properties.ValueMember <> value Then
                ' The repository item drops its cached value member on this change, so values are
                ' then read through the new member.
                MyBase.Properties.ValueMember = value
                BindingHelpers.LookUpEditBindingHelper.FinishSetupLookUpEdit(Me)
            End If
        End Set
    End Property

    Public Event SelectedIndexChanged As EventHandler Implements Models.IComboBox.SelectedIndexChanged

#End Region

#Region "IComboBox"

    Public Property SelectedIndex As Integer Implements Models.IComboBox.SelectedIndex
        Get
            Return m_selectedIndex
        End Get
        Set(value As Integer)
            ' Setting the current index does nothing. An index outside 0 to Items.Count - 1, e.g.
            ' 5 with three rows, becomes -1 and leaves EditValue unchanged, yet the event is still
            ' raised because the requested value differed.
            If value <> m_selectedIndex Then
                If value < 0 OrElse value >= Items.Count Then
                    value = -1
                Else
                    ' Assigning EditValue runs OnEditValueChanged, which leaves the index and the
                    ' event to this setter. The line below then stores the requested index.
                    ' Example: if rows 1 and 3 share a value, setting 3 keeps 3.
                    m_settingSelectedIndex = True
                    Try
                        EditValue = Properties.GetDataSourceValue(value)
                    Finally
                        ' Finally clears the flag even if assigning EditValue throws, so later
                        ' edit value changes update the index again.
                        m_settingSelectedIndex = False
                    End Try
                End If

                m_selectedIndex = value
                OnSelectedIndexChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedItem As Object Implements Models.IComboBox.SelectedItem
        Get
            ' Returns Nothing for -1 or for an index no longer inside Items; otherwise it returns
            ' the whole row object, not its value member.
            If m_selectedIndex >= 0 AndAlso m_selectedIndex < Items.Count Then
                Return Items(m_selectedIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Items As IList Implements Models.IComboBox.Items
        Get
            Return Properties.Items
        End Get
    End Property

    ''' <summary>
    ''' Standard maps to DropDown and HideTextEditor to DropDownList; Simple and any other value are
    ''' stored as Standard, so they read back as DropDown.
    ''' </summary>
    Public Property DropDownStyle As ComboBoxStyle Implements Models.IComboBox.DropDownStyle
        Get
            Select Case Properties.TextEditStyle
                Case DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    Return ComboBoxStyle.DropDown
                Case DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                    Return ComboBoxStyle.DropDownList
                Case Else
                    Return ComboBoxStyle.Simple
            End Select
        End Get
        Set(value As ComboBoxStyle)
            Select Case value
                Case ComboBoxStyle.DropDown
                    Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                Case ComboBoxStyle.DropDownList
                    Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                Case Else
                    Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
            End Select
        End Set
    End Property

#End Region

#Region "Protected members"

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            RemoveHandler PT.Main.workspace.OnStyleChange, New PT.workspace.PTWorkspace.OnStyleChangeEventHandler(AddressOf UpdateStyle)
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Overridable so derived editors can act around the event; both OnEditValueChanged and the
    ''' SelectedIndex setter call it.
    ''' </summary>
    Protected Overridable Sub OnSelectedIndexChanged(e As EventArgs)
        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

#End Region

#Region "UpdateStyle"

    ''' <summary>
    ''' Reads the current window style on each call and copies it into the normal, drop-down,
    ''' read-only and disabled appearances. It then assigns the style to WindowStyle and turns off
    ''' the default look and feel so these settings apply.
    ''' </summary>
    Private Sub UpdateStyle()
        Dim style = PT.Main.workspace.styles.window

        Dim currentStyle = style

        'normal editor state
        Properties.Appearance.Options.UseFont = True
        Properties.Appearance.Font = currentStyle.textBoxFont.ToFont()
        Properties.Appearance.ForeColor = currentStyle.textBoxFont.foreColor.ToColor()
        Properties.Appearance.BackColor = currentStyle.textBoxBackColor.ToColor()
        Properties.Appearance.BorderColor = currentStyle.controlBorderColor.ToColor()

        'drop down list editor state
        Properties.AppearanceDropDown.Options.UseFont = True
        Properties.AppearanceDropDown.Font = currentStyle.textBoxFont.ToFont()
        Properties.AppearanceDropDown.ForeColor = currentStyle.textBoxFont.foreColor.ToColor()
        Properties.AppearanceDropDown.BackColor = currentStyle.textBoxBackColor.ToColor()

        'readonly editor state
        Properties.AppearanceReadOnly.Options.UseFont = True
        Properties.AppearanceReadOnly.Font = currentStyle.textBoxFont.ToFont()
        Properties.AppearanceReadOnly.ForeColor = currentStyle.textBoxFont.foreColor.ToColor()
        Properties.AppearanceReadOnly.BackColor = currentStyle.textBoxReadOnlyBackColor.ToColor()

        'disabled editor state
        Properties.AppearanceDisabled.Font = currentStyle.textBoxFont.ToFont()
        Properties.AppearanceDisabled.ForeColor = currentStyle.textBoxFont.foreColor.ToColor()
        Properties.AppearanceDisabled.BackColor = currentStyle.textBoxReadOnlyBackColor.ToColor()

        currentStyle = Nothing

        'assign (updated) style
        WindowStyle = style
        LookAndFeel.UseWindowsXPTheme = False
        LookAndFeel.UseDefaultLookAndFeel = False
        LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D
    End Sub

#End Region
End Class
End Namespace
