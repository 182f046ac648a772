' Implements a composite account picker with an office combo box, a person combo box and an
' alternative person text box, acting as the view side of IAccountManagerDataProvider(Of String).
' A PTAccountSelectorManager created in Initialize holds the selection logic and reads and writes
' the widgets through the interface members, which are implemented privately here. The selection
' handlers, the validators and the tooltip members all use objects that only Initialize supplies,
' so Initialize has to run first. Picking an office makes the manager reload the persons, and
' selection changes mark the workspace as changed. The control stays hidden until a run-time
' OnLoad has laid it out.
Imports System.ComponentModel
Imports Models
Imports Models.Accounts
Imports EvtaTro.ProTrader.Model.Interfaces

Namespace Controls
    Partial Public Class PTAccountSelector
        Implements IAccountManagerDataProvider(Of String)

        ''' <summary>
        ''' Supplied by Initialize; the office and person tooltip-text members read and write
        ''' through it.
        ''' </summary>
        Private mToolTip As ToolTip
        Private mMsgBox As IMessageBox
        Private mPersonText, mOfficeText As String
        Private mPersonTooltipText, mOfficeTooltipText As String
        Private mHasOffices As Boolean
        Private mDemoMark As String
        ''' <summary>
        ''' Becomes True only at the end of a run-time OnLoad, after the combos have been sized.
        ''' </summary>
        Private mLoaded As Boolean = False
        Private mPersonIsTextBox As Boolean = False
        Private mPersonType As BridgeTraderInterfaces.BridgeTraderPersonTypes
        Private mAllPersonItemIsIncluded As Boolean = False
        ''' <summary>
        ''' Backing field for IgnorePersonComboText; in this code it is only stored and returned.
        ''' </summary>
        Private mIgnorePersonComboText As Boolean = False

        ''' <summary>
        ''' Built in Initialize with this control as its data provider and the parent form as
        ''' PTForm; TryCast yields Nothing when the parent form is not a PTForm.
        ''' </summary>
        Private mAccountManager As Utilities.PTAccountSelectorManager
#Region " Initialize "

        Public Sub New()
            MyBase.New()
            ' Hidden from construction onward; OnLoad makes it visible again only outside design
            ' mode.
            Me.Visible = False
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' These overrides give the base class the concrete office combo, person combo and panel to
        ''' work on.
        ''' </summary>
        Protected Overrides ReadOnly Property OfficeDropDown As System.Windows.Forms.Control
            Get
                Return cboOffices
            End Get
        End Property

        Protected Overrides ReadOnly Property PersonDropDown As System.Windows.Forms.Control
            Get
                Return cboPersons
            End Get
        End Property

        Protected Overrides ReadOnly Property Panel As Control
            Get
                Return PanelLine
            End Get
        End Property

        Public ReadOnly Property AccountManager As Utilities.PTAccountSelectorManager
            Get
                Return mAccountManager
            End Get
        End Property

        Friend ReadOnly Property ToolTip As System.Windows.Forms.ToolTip
            Get
                Return mToolTip
            End Get
        End Property

#End Region

#Region " Property "

        Private Property IAccountManagerDataProvider_Visible As Boolean Implements IAccountManagerDataProvider(Of String).Visible
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' The setter re-runs SetComboSizes so the person text box keeps matching the person combo
        ''' after the office combo is shown or hidden.
        ''' </summary>
        Public Property IsAccountOfficeComboBoxVisible As Boolean
            Get
                Return cboOffices.Visible
            End Get
            Set(ByVal Value As Boolean)
                cboOffices.Visible = Value
                SetComboSizes()
            End Set
        End Property

        Public Property IsAccountOfficesComboBoxEnabled As Boolean
            Get
                Return cboOffices.Enabled
            End Get
            Set(ByVal Value As Boolean)
                cboOffices.Enabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Editable maps to DropDown (free typing) and not editable to DropDownList (pick only);
        ''' OnLoad resets the style to DropDownList.
        ''' </summary>
        Private Property IAccountManagerDataProvider_IsAccountOfficesComboBoxEditable As Boolean Implements IAccountManagerDataProvider(Of String).IsAccountOfficesComboBoxEditable
            Get
                Return cboOffices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    cboOffices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
                Else
                    cboOffices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                End If
            End Set
        End Property

        Private Property IAccountManagerDataProvider_IsPersonTextBoxVisible As Boolean Implements IAccountManagerDataProvider(Of String).IsPersonTextBoxVisible
            Get
                Return TextBoxPerson.Visible
            End Get
            Set(ByVal Value As Boolean)
                TextBoxPerson.Visible = Value
            End Set
        End Property

        Private Property IAccountManagerDataProvider_IsPersonComboBoxVisible As Boolean Implements IAccountManagerDataProvider(Of String).IsPersonComboBoxVisible
            Get
                Return cboPersons.Visible
            End Get
            Set(ByVal Value As Boolean)
                cboPersons.Visible = Value
            End Set
        End Property
        Private Property IAccountManagerDataProvider_IsPersonTextBoxEnabled As Boolean Implements IAccountManagerDataProvider(Of String).IsPersonTextBoxEnabled
            Get
                Return TextBoxPerson.Enabled
            End Get
            Set(ByVal Value As Boolean)
                TextBoxPerson.Enabled = Value
            End Set
        End Property

        Private Property IAccountManagerDataProvider_IsPersonComboBoxEnabled As Boolean Implements IAccountManagerDataProvider(Of String).IsPersonComboBoxEnabled
            Get
                Return cboPersons.Enabled
            End Get
            Set(ByVal Value As Boolean)
                cboPersons.Enabled = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter gives Nothing whenever the combo's data source is not a sequence of
        ''' PTAccountListItem. The setter casts each item to PTListItem(Of Object) and hands the
        ''' list to SetControl.
        ''' </summary>
        Private Property AccountOfficesCollection As System.Collections.Generic.IEnumerable(Of Models.PTAccountListItem) Implements IAccountManagerDataProvider(Of String).AccountOfficesCollection
            Get
                Return TryCast(cboOffices.DataSource, System.Collections.Generic.IEnumerable(Of Models.PTAccountListItem))
            End Get
            Set(ByVal Value As System.Collections.Generic.IEnumerable(Of Models.PTAccountListItem))
                PTListItem(Of Object).SetControl(CType(cboOffices, Models.IComboBox), Value.Cast(Of PTListItem(Of Object)).ToList, -1)
            End Set
        End Property

        ''' <summary>
        ''' The setter looks up the item with the same value in the current collection, so the combo
        ''' receives an instance from its own list; when nothing matches, EditValue becomes Nothing.
        ''' </summary>
        Private Property IAccountManagerDataProvider_OfficeSelected As Models.PTAccountListItem Implements IAccountManagerDataProvider(Of String).OfficeSelected
            Get
                Return cboOffices.SelectedItem
            End Get

            Set(your_Value As Models.PTAccountListItem)
                Me.cboOffices.EditValue = Me.AccountOfficesCollection.Where(Function(o) o.value = your_Value.value).FirstOrDefault
            End Set
        End Property

        Private Property IAccountManagerDataProvider_AccountOfficesSelectedIndex As Integer Implements IAccountManagerDataProvider(Of String).AccountOfficesSelectedIndex
            Get
                Return cboOffices.SelectedIndex
            End Get
            Set(ByVal Value As Integer)
                cboOffices.SelectedIndex = Value
            End Set
        End Property

        Private Property IAccountManagerDataProvider_AccountOfficeComboBoxText As String Implements IAccountManagerDataProvider(Of String).AccountOfficeComboBoxText
            Get
                Return cboOffices.Text
            End Get
            Set(ByVal Value As String)
                cboOffices.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter reads the combo's Items. The setter binds an array copy of the sequence, so
        ''' later changes to the caller's list do not reach the combo.
        ''' </summary>
        Private Property PersonsCollection As System.Collections.Generic.IEnumerable(Of String) Implements IAccountManagerDataProvider(Of String).PersonsCollection
            Get
                Return cboPersons.Items.Cast(Of String)
            End Get
            Set(ByVal Value As System.Collections.Generic.IEnumerable(Of String))
                cboPersons.DataSource = Value.ToArray
            End Set
        End Property

        ''' <summary>
        ''' The setter picks the first item equal to the given string; when no item matches it
        ''' assigns Nothing, which clears the selection.
        ''' </summary>
        Private Property IAccountManagerDataProvider_SelectedPerson As String Implements IAccountManagerDataProvider(Of String).SelectedPerson
            Get
                Return cboPersons.SelectedItem
            End Get
            Set(your_Value As String)
                Me.cboPersons.SelectedItem = Me.PersonsCollection.Where(Function(p) p = your_Value).FirstOrDefault
            End Set
        End Property

        Private Property IAccountManagerDataProvider_PersonsSelectedIndex As Integer Implements IAccountManagerDataProvider(Of String).PersonsSelectedIndex
            Get
                Return cboPersons.SelectedIndex
            End Get
            Set(ByVal Value As Integer)
                ' Out-of-range indexes are turned into -1. For example, 5 with three items becomes
                ' -1 and clears the selection instead of throwing.
                If Value < 0 OrElse Value >= cboPersons.Items.Count Then Value = -1
                cboPersons.SelectedIndex = Value
            End Set
        End Property

        Private Property IAccountManagerDataProvider_PersonComboBoxText As String Implements IAccountManagerDataProvider(Of String).PersonComboBoxText
            Get
                Return cboPersons.Text
            End Get
            Set(ByVal Value As String)
                cboPersons.Text = Value
            End Set
        End Property


        Private Property IAccountManagerDataProvider_PersonTextBoxText As String Implements IAccountManagerDataProvider(Of String).PersonTextBoxText
            Get
                Return TextBoxPerson.Text
            End Get
            Set(ByVal Value As String)
                TextBoxPerson.Text = Value
            End Set
        End Property


        Public Property IgnorePersonComboText As Boolean
            Get
                Return mIgnorePersonComboText
            End Get
            Set(value As Boolean)
                mIgnorePersonComboText = value
            End Set
        End Property

#End Region

#Region " Size "

        ''' <summary>
        ''' Positions all three person and office widgets at the top with the control's height, with
        ''' the office combo at the left edge. The person combo's horizontal placement is left to
        ''' SetComboSizes, and the person text box starts hidden.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            mLoaded = False
            Me.Visible = False
            With (cboOffices)
                .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                .Dock = System.Windows.Forms.DockStyle.None
                .Height = Me.Height
                .Top = 0
                .Left = 0
            End With
            With (cboPersons)
                .Dock = System.Windows.Forms.DockStyle.None
                .Height = Me.Height
                .Top = 0
            End With
            With TextBoxPerson
                .Height = Me.Height
                .Top = 0
                .Visible = False
            End With
            ' In design mode the control stays hidden and unsized, and mLoaded stays False.
            If Me.DesignMode = False Then
                SetComboSizes()
                mLoaded = True
                Me.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' Re-lays out the widgets every time visibility changes, including the Visible changes
        ''' made by the constructor and by OnLoad.
        ''' </summary>
        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            SetComboSizes()
        End Sub

        ''' <summary>
        ''' After the base sizing, the text box copies the person combo's width and left, so
        ''' whichever person widget is showing fills the same slot.
        ''' </summary>
        Protected Overrides Sub SetComboSizes()
            MyBase.SetComboSizes()
            ' Guards against calls that arrive before InitializeComponent has created the designer
            ' fields, such as a Visible change made in the constructor.
            If Me.TextBoxPerson IsNot Nothing Then
                With Me.TextBoxPerson
                    .Width = Me.cboPersons.Width
                    .Left = Me.cboPersons.Left
                End With
            End If
        End Sub
        ''' <summary>
        ''' The tooltip and message box are stored before the manager is built. That way they are
        ''' already in place if the manager calls back into the provider members during its own
        ''' Initialize.
        ''' </summary>
        Public Sub Initialize(ByRef app As Base.PTApplication, ByRef tooltip As ToolTip, ByRef msgBox As EvtaTro.ProTrader.Model.Interfaces.IMessageBox)
            mToolTip = tooltip
            mMsgBox = msgBox
            mAccountManager = New Utilities.PTAccountSelectorManager(Me, TryCast(Me.ParentForm, Forms.PTForm))
            mAccountManager.Initialize(app)
        End Sub
#End Region

#Region " Public "
        ''' <summary>
        ''' Both update methods go through the collection property setters, so the office list gets
        ''' SetControl and the person list is bound as an array copy.
        ''' </summary>
        Private Sub IAccountManagerDataProvider_UpdateAccountOfficesCollection(officesList As List(Of Models.PTAccountListItem)) Implements IAccountManagerDataProvider(Of String).UpdateAccountOfficesCollection
            Me.AccountOfficesCollection = officesList
        End Sub
        Private Sub IAccountManagerDataProvider_UpdatePersonsCollection(personsList As List(Of String)) Implements IAccountManagerDataProvider(Of String).UpdatePersonsCollection
            Me.PersonsCollection = personsList
        End Sub
        ''' <summary>
        ''' Both tooltip properties use mToolTip and need Initialize to have run.
        ''' </summary>
        Private Property IAccountManagerDataProvider_OfficeToolTipText As String Implements IAccountManagerDataProvider(Of String).OfficeToolTipText
            Get
                Return mToolTip.GetToolTip(Me.cboOffices)
            End Get
            Set(ByVal Value As String)
                mToolTip.SetToolTip(Me.cboOffices, Value)
            End Set
        End Property
        Private Property IAccountManagerDataProvider_PersonToolTipText As String Implements IAccountManagerDataProvider(Of String).PersonToolTipText
            Get
                Return mToolTip.GetToolTip(Me.cboPersons)
            End Get
            Set(ByVal Value As String)
                mToolTip.SetToolTip(Me.cboPersons, Value)
            End Set
        End Property

#End Region

#Region " Private "

        ''' <summary>
        ''' A cleared selection (index -1) is ignored; any real pick marks the workspace as changed.
        ''' Exceptions are swallowed.
        ''' </summary>
        Private Sub cboPersons_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPersons.SelectedIndexChanged
            Try
                If cboPersons.SelectedIndex < 0 Then Return
                Main.workspace.changed = True
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Reloads persons for the manager's selected office. On failure the person items are
        ''' cleared and the error is shown. The Finally marks the workspace changed in every case,
        ''' including the early Return for index -1.
        ''' </summary>
        Private Sub cboOffices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboOffices.SelectedIndexChanged
            Try
                If cboOffices.SelectedIndex < 0 Then Return
                mAccountManager.UpdatePersons(mAccountManager.SelectedOffice)
            Catch ex As Exception
                cboPersons.Items.Clear()
                mMsgBox.ErrorMsg(ex)
            Finally
                Main.workspace.changed = True
            End Try
        End Sub

        Public Function Validateperson(Optional ByVal mustBeInTheList As Boolean = False) As Boolean

            ' No checks apply when person entry is disabled, when the person is entered through
            ' the combo rather than the text box, or when all persons are selected.
            If Not mAccountManager.PersonIsEnabled OrElse Not mAccountManager.PersonIsTextBox OrElse mAccountManager.AllPersonsSelected Then Return True


            Dim person As String = mAccountManager.SelectedPerson
            If String.IsNullOrEmpty(person) OrElse person.Trim = "" Then

                mMsgBox.ErrorMsg("error.value.is.required")
                TextBoxPerson.Focus()
                Return False

            ElseIf person.IndexOf("*") >= 0 Then

                Return True

            ElseIf cboPersons.Items.IndexOf(person) >= 0 Then

                Return True

            ElseIf mAccountManager.SelectedPerson = mPersonText Or mustBeInTheList Then

                mMsgBox.ErrorMsg("error.invalid.account.number")
                TextBoxPerson.Focus()
                Return False

            Else
                Return True
            End If

        End Function

        Public Function ValidateOffice(Optional ByVal mustBeInTheList As Boolean = False) As Boolean

            If Not cboOffices.Enabled Then Return True

            ' Trimmed before the emptiness test, so "  " counts as empty and raises the
            ' required-value error.
            Dim office As String = mAccountManager.SelectedOffice.Trim()
            If office = "" Then

                mMsgBox.ErrorMsg("error.value.is.required")
                cboOffices.Focus()
                Return False

            ElseIf cboOffices.Items.IndexOf(office) >= 0 Then

                Return True

            ElseIf mAccountManager.SelectedOffice = mOfficeText Or mustBeInTheList Then

                mMsgBox.ErrorMsg("error.invalid.account.number")
                cboOffices.Focus()
                Return False

            Else
                Return True
            End If


        End Function

        Private Sub cboPersons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboPersons.KeyDown
            Try
                ' Any key pressed in the person combo resets a visible, non-empty office combo to
                ' its first entry. If that changes the index, cboOffices_SelectedIndexChanged runs
                ' and reloads the persons.
                If cboOffices.Visible And cboOffices.Items.Count > 0 Then
                    cboOffices.SelectedIndex = 0
                End If
            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub

#End Region

    End Class
End Namespace
