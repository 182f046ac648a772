' Builds and manages one row of a preferences panel: a label, an editor control picked by the
' runtime type of value, optional select and reset buttons, and any extra controls, all placed in
' the parent panel's columns. The caller fills value, defaultValue and the flags, then calls
' CreateControl with the row's top. The user edits through the control or through dialogs that
' raise OnValidateControl. UpdateValue copies the control's state back into value, and Save only
' raises OnSave. SetItemText and SetControlText re-read every caption from the parent's Strings,
' so they can be called again when the culture changes.
Imports PTPresentation
Imports ProTrader.Forms
Imports System.Windows.Forms
Imports ProTrader.Controls

Namespace Base
''' <summary>
''' This class references a line in the PTPreferencePanel object
''' </summary>
''' <remarks>
''' in PTPreferencePanel can navigate across each item and its control
''' </remarks>
Public Class PTPreferenceItem

    ''' <summary>
    ''' The runtime type of value (Color, Font, Boolean, PTXtraPanel or anything else) decides which
    ''' editor CreateControl builds and how UpdateValue reads it back.
    ''' </summary>
    Public value As Object
    ''' <summary>
    ''' Reset copies this into value. Validate_Control checks whether it is numeric to decide if the
    ''' text box must hold a number.
    ''' </summary>
    Public defaultValue As Object
    Public control As Control
    ''' <summary>
    ''' Only consulted when value is not a Color, Font or Boolean, so a Boolean value yields a check
    ''' box even if this is set.
    ''' </summary>
    Public isCombo As Boolean
    ''' <summary>
    ''' Only affects the text box branch: the box becomes read-only, a browse button is added and
    ''' hasButton returns True.
    ''' </summary>
    Public isFile As Boolean
    Public fileFilter As String
    Public selectButton As DevExpress.XtraEditors.SimpleButton
    Public setDefaultButton As DevExpress.XtraEditors.SimpleButton
    Public defaultFolder As String
    ''' <summary>
    ''' Applied to the select and reset buttons only when setEnabled is True; otherwise the buttons
    ''' keep their default enabled state.
    ''' </summary>
    Public isEnabled As Boolean
    Public setEnabled As Boolean
    ' These are second - third - ... controls that we need to add
    Public extraControls As New List(Of Control)
    ''' <summary>
    ''' Text colour of the font sample. CreateControl applies it and the font dialog starts from it,
    ''' but only UpdateValue writes it, reading the label's ForeColor.
    ''' </summary>
    Public foreColor As Color
    ''' <summary>
    ''' Reset puts this back on the font sample label; it does not change the foreColor field.
    ''' </summary>
    Public defaultForeColor As Color

    ''' <summary>
    ''' Resource key whose localized string becomes the row label and, for most editors, the
    ''' tooltip.
    ''' </summary>
    Private ReadOnly mResource As String
    Private mText As String
    ''' <summary>
    ''' Stays Nothing until CreateControl runs, so SetItemText only stores the text before then.
    ''' </summary>
    Private mLbl As Label
    Private mParent As PTPreferencePanel

    ''' <summary>
    ''' The text is resolved here, so the parent's Strings must already be available when the item
    ''' is constructed.
    ''' </summary>
    Public Sub New(ByRef parent As PTPreferencePanel, ByVal key As String)
        Me.mParent = parent
        Me.mResource = key

        SetItemText()
    End Sub

    ''' <summary>
    ''' True exactly for the cases where CreateControl creates a select button: Color, Font and file
    ''' items. Color and Font items also get a reset button.
    ''' </summary>
    Public ReadOnly Property hasButton() As Boolean
        Get
            If TypeOf Me.value Is System.Drawing.Color Then
                Return True
            ElseIf TypeOf Me.value Is System.Drawing.Font Then
                Return True
            ElseIf Me.isFile Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

    ''' <summary>
    ''' Get and Reset the label in the selected string
    ''' </summary>
    Public Sub SetItemText()
        mText = mParent.Strings.GetValue(Me.mResource)

        If mLbl IsNot Nothing Then
            mLbl.Text = mText
        End If

        ' When culture changes, the tooltip must be updated
        If Me.control IsNot Nothing Then
            ' Skipped before CreateControl because there is no control to attach a tooltip to yet.
            SetControlToolTip()
        End If
    End Sub

    ''' <summary>
    ''' Set controls' strings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetControlText()

        ' Captions are chosen by the type of value. CreateControl calls this after the buttons
        ' exist, and it can be called again to relocalize. For fonts the sample label's text is
        ' replaced by a localized sample string.
        If TypeOf value Is System.Drawing.Color Then
            If selectButton IsNot Nothing Then
                selectButton.Text = mParent.Strings.GetValue("button.select.color")
                mParent.toolTip.SetToolTip(selectButton, mParent.Strings.GetValue("ttip.button.select.color"))
            End If

            If setDefaultButton IsNot Nothing Then
                setDefaultButton.Text = mParent.Strings.GetValue("button.reset")
                mParent.toolTip.SetToolTip(setDefaultButton, mParent.Strings.GetValue("ttip.button.reset.to.default"))
            End If
        ElseIf TypeOf value Is System.Drawing.Font Then
            If control IsNot Nothing Then
                control.Text = mParent.Strings.GetValue("lbl.preference.font.sample")
            End If
            If selectButton IsNot Nothing Then
                selectButton.Text = mParent.Strings.GetValue("button.select.font")
                mParent.toolTip.SetToolTip(selectButton, mParent.Strings.GetValue("ttip.button.select.font"))
            End If
            If setDefaultButton IsNot Nothing Then
                setDefaultButton.Text = mParent.Strings.GetValue("button.reset")
                mParent.toolTip.SetToolTip(setDefaultButton, mParent.Strings.GetValue("ttip.button.reset.to.default"))
            End If
        ElseIf TypeOf value Is ProTrader.Forms.PTFormPreferences.FlashModePanel Then
            Dim flasModePanel As ProTrader.Forms.PTFormPreferences.FlashModePanel
            flasModePanel = CType(value, ProTrader.Forms.PTFormPreferences.FlashModePanel)

            ' Flash mode panels localize their own buttons from the same string source.
            flasModePanel.UpdateButtonText(mParent.Strings)

        ElseIf Me.isFile AndAlso Not IsNothing(selectButton) Then
            selectButton.Text = mParent.Strings.GetValue("button.browse")
            mParent.toolTip.SetToolTip(selectButton, mParent.Strings.GetValue("ttip.button.browse.file"))
        End If

        ' Extra controls and their children are translated through string Tags.
        SetControlTextByTag(extraControls)
    End Sub

    ''' <summary>
    ''' Walks the controls recursively and translates each one whose Tag is a String, using the Tag
    ''' as the resource key. An empty sequence returns at once. Because CreateControl later sets
    ''' each extra control's Tag to this item, later calls translate only their children.
    ''' </summary>
    Private Sub SetControlTextByTag(ByVal controls As IEnumerable(Of Control))
        If controls IsNot Nothing AndAlso controls.Any() = False Then Return
        For Each control As Control In controls
            If TypeOf control.Tag Is String Then control.Text = mParent.Strings.GetValue(CStr(control.Tag))

            SetControlTextByTag(control.Controls.Cast(Of Control))
        Next
    End Sub
#Region "Events"

    Public Delegate Sub OnValidateEventHandler(ByRef textBox As TextBox, ByRef valid As Boolean)
    Public Event OnValidate As OnValidateEventHandler

    Public Delegate Sub OnSaveEventHandler(ByRef sender As PTPreferenceItem)
    Public Event OnSave As OnSaveEventHandler

    Public Delegate Sub OnValidateControlEventHandler(ByVal sender As Object)
    Public Event OnValidateControl As OnValidateControlEventHandler

    Public Delegate Sub OnInitializeComboEventHandler(ByRef combo As PTStylableLookUpEdit)
    Public Event OnInitializeCombo As OnInitializeComboEventHandler

#End Region

    ''' <summary>
    ''' value becomes defaultValue even when that is Nothing, but the control is only updated when
    ''' both the default and the control exist. Type tests run on the restored value, and a Boolean
    ''' is matched before isCombo. A text box receives the value converted to String, so a numeric
    ''' default of 5 shows as "5".
    ''' </summary>
    Public Overridable Sub Reset()
        Me.value = Me.defaultValue

        If Not Me.defaultValue Is Nothing AndAlso Me.control IsNot Nothing Then
            If TypeOf value Is System.Drawing.Color Then
                Me.control.BackColor = CType(Me.value, System.Drawing.Color)
                mParent.toolTip.SetToolTip(Me.control, CType(Me.value, System.Drawing.Color).ToString)
            ElseIf TypeOf value Is System.Drawing.Font Then
                CType(Me.control, Label).Font = CType(value, System.Drawing.Font)
                CType(Me.control, Label).ForeColor = defaultForeColor
                mParent.toolTip.SetToolTip(Me.control, CType(value, System.Drawing.Font).ToString)
            ElseIf TypeOf value Is Boolean Then
                CType(Me.control, CheckBox).Checked = CType(value, Boolean)
            ElseIf isCombo Then
                CType(Me.control, PTStylableLookUpEdit).EditValue = value
            ElseIf TypeOf Me.control Is TextBox Then
                Me.control.Text = CType(value, String)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Combo and check box are recognized by control type. Colour and font editors are both Labels,
    ''' so they are told apart by the type of the current value. A text box always yields a String,
    ''' so typing "7" over a numeric default stores "7". A PTXtraPanel matches no branch and leaves
    ''' value unchanged.
    ''' </summary>
    Public Overridable Sub UpdateValue()
        If control IsNot Nothing Then
            If TypeOf control Is PTStylableLookUpEdit Then
                value = CType(control, PTStylableLookUpEdit).EditValue
            ElseIf TypeOf control Is CheckBox Then
                value = CType(control, CheckBox).Checked
            ElseIf TypeOf value Is System.Drawing.Color Then
                value = CType(control, Label).BackColor
            ElseIf TypeOf value Is System.Drawing.Font Then
                value = CType(control, Label).Font
                foreColor = CType(control, Label).ForeColor
            ElseIf TypeOf control Is TextBox Then
                value = control.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Persistence is left to OnSave handlers. Save does not call UpdateValue itself.
    ''' </summary>
    Public Overridable Sub Save()
        RaiseEvent OnSave(Me)
    End Sub

    ''' <summary>
    ''' top is the row's pixel offset. The columns are 0 for the label, 1 for the editor, 2 for the
    ''' select button and 3 for the reset button; extras go in column 4 when the parent reports
    ''' thereAreControls, otherwise in column 3.
    ''' </summary>
    Public Overridable Sub CreateControl(ByVal top As Integer)
        Dim isPanel As Boolean = False

        ' Create label
        mLbl = New Label
        mLbl.Text = mText
        mLbl.Top = top
        mLbl.Left = mParent.columns(0).left
        mLbl.Width = mParent.columns(0).width
        mParent.panel.Controls.Add(mLbl)

        ' Clearing the buttons from any earlier call ensures only the buttons created below for
        ' the current type get placed.
        selectButton = Nothing
        setDefaultButton = Nothing

        If TypeOf value Is System.Drawing.Color Then
            control = New Label
            control.BackColor = CType(value, System.Drawing.Color)
            CType(control, Label).BorderStyle = BorderStyle.Fixed3D
            mParent.toolTip.SetToolTip(control, (CType(value, System.Drawing.Color).ToString))
            SetupButtons(New EventHandler(AddressOf ButtonColor_Click))
        ElseIf TypeOf value Is System.Drawing.Font Then
            control = New Label
            control.BackColor = Color.White
            CType(control, Label).BorderStyle = BorderStyle.Fixed3D
            CType(control, Label).ForeColor = foreColor
            CType(control, Label).Font = CType(value, Font)
            CType(control, Label).TextAlign = ContentAlignment.TopLeft
            mParent.toolTip.SetToolTip(control, CType(value, Font).ToString)
            SetupButtons(New EventHandler(AddressOf ButtonFont_Click))
        ElseIf TypeOf value Is Boolean Then
            control = New CheckBox
            control.Text = ""
            CType(control, CheckBox).Checked = CType(value, Boolean)
            AddHandler CType(control, CheckBox).LostFocus, AddressOf Validate_Control
        ElseIf isCombo Then
            ' init combo
            control = New PTStylableLookUpEdit
            CType(control, PTStylableLookUpEdit).DropDownStyle = ComboBoxStyle.DropDownList
            AddHandler CType(control, PTStylableLookUpEdit).SelectedIndexChanged, AddressOf Validate_Control
        ElseIf TypeOf value Is PTXtraPanel Then
            isPanel = True
            ' The panel stored in value is itself the editor, so it gets no text box or buttons.
            control = CType(value, Control)
        Else
            control = New TextBox
            control.BackColor = Color.White
            If value Is Nothing Then
                CType(control, TextBox).Text = ""
            Else
                ' Non-string values such as numbers are shown through ToString and come back as
                ' text in UpdateValue.
                CType(control, TextBox).Text = value.ToString()
            End If
            AddHandler CType(control, TextBox).LostFocus, AddressOf Validate_Control

            If isFile Then
                SetupSelectButton(AddressOf ButtonBrowseFile_Click)
                ' disable edit
                CType(control, TextBox).ReadOnly = True
            End If

        End If

        ' Runs after the buttons are created so their captions and tooltips can be set.
        SetControlText()

        If control IsNot Nothing Then
            ' locate the reference on the screen
            control.Top = top
            control.Left = mParent.columns(1).left
            If Not isPanel Then
                control.Width = mParent.columns(1).width
            Else
                ' Panels stretch to the right edge. For example, with a panel width of 600 and
                ' column 1 at 150, the width is 450, and the anchor keeps it stretched on resize.
                control.Width = mParent.panel.Width - control.Left
                control.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            End If
            ' add the reference to the screen
            mParent.panel.Controls.Add(control)

            SetControlToolTip()
        End If

        If TypeOf Me.control Is PTStylableLookUpEdit Then
            ' Handlers fill the lookup first. EditValue is assigned afterwards so the stored value
            ' can match an item that is already loaded.
            RaiseEvent OnInitializeCombo(CType(Me.control, PTStylableLookUpEdit))
            CType(control, PTStylableLookUpEdit).EditValue = value
        End If

        If selectButton IsNot Nothing Then
            selectButton.Top = top
            selectButton.Left = mParent.columns(2).left
            selectButton.Width = mParent.columns(2).width
            mParent.panel.Controls.Add(selectButton)

            If setEnabled Then selectButton.Enabled = isEnabled
        End If

        If setDefaultButton IsNot Nothing Then
            setDefaultButton.Top = top
            setDefaultButton.Left = mParent.columns(3).left
            setDefaultButton.Width = mParent.columns(3).width
            mParent.panel.Controls.Add(setDefaultButton)

            If setEnabled Then setDefaultButton.Enabled = isEnabled
        End If

        ' Extras are laid out left to right, each followed by a gap equal to its own height. For
        ' example, starting at 400, a control 80 wide and 20 high puts the next one at 500.
        If extraControls.Count > 0 Then
            Dim i As Integer
            If mParent.thereAreControls Then
                i = mParent.columns(4).left
            Else
                i = mParent.columns(3).left
            End If

            For Each control As Control In extraControls
                control.Top = top
                control.Left = i
                ' Tagging each extra control with its owning item lets handlers find the row, and
                ' makes SetControlTextByTag skip the control's own caption.
                control.Tag = Me
                i += control.Width + control.Height
                mParent.panel.Controls.Add(control)
            Next
        End If

        ' showing all controls in the panel (some controls as consolidated have the visible property in false)
        For Each c As Control In mParent.panel.Controls
            If Not c.Visible Then
                c.Visible = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Colour and font items get both buttons; file items call SetupSelectButton alone and get no
    ''' reset button.
    ''' </summary>
    Private Sub SetupButtons(ByVal selectClickHandler As EventHandler)
        ' Setup buttons
        SetupSelectButton(selectClickHandler)

        ' SetDefaultButton
        setDefaultButton = New DevExpress.XtraEditors.SimpleButton
        Main.Main.ApplySimpleButtonStyle(setDefaultButton, Main.Main.workspace.styles.window)
        AddHandler setDefaultButton.Click, AddressOf ButtonReset_Click
    End Sub

    Private Sub SetupSelectButton(ByVal selectClickHandler As EventHandler)
        ' SelectButton
        selectButton = New DevExpress.XtraEditors.SimpleButton
        Main.Main.ApplySimpleButtonStyle(selectButton, Main.Main.workspace.styles.window)

        AddHandler selectButton.Click, selectClickHandler
    End Sub

    ''' <summary>
    ''' Colour and font editors keep a tooltip showing the value's string form, which is set
    ''' elsewhere; every other editor shows the label text.
    ''' </summary>
    Private Sub SetControlToolTip()
        If Not (TypeOf value Is Font) And Not (TypeOf value Is Color) Then
            mParent.toolTip.SetToolTip(control, mText)
        End If
    End Sub

    ''' <summary>
    ''' The dialog opens on the current colour. On OK, value and the swatch change immediately,
    ''' before any Save, and listeners are notified.
    ''' </summary>
    Private Sub ButtonColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dialog As New ColorDialog
        dialog.AllowFullOpen = True
        dialog.ShowHelp = True
        dialog.Color = CType(value, System.Drawing.Color)


        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            value = dialog.Color
            CType(control, Label).BackColor = dialog.Color
            mParent.toolTip.SetToolTip(control, CType(value, System.Drawing.Color).ToString)
            RaiseEvent OnValidateControl(control)
        End If
    End Sub

    Private Sub ButtonFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dialog As New FontDialog
        dialog.ShowColor = False
        dialog.Font = CType(value, Font)
        ' ShowColor ends up True, so the user can pick the sample's text colour alongside the
        ' font.
        dialog.ShowColor = True
        dialog.Color = foreColor

        ' Any result other than Cancel is accepted.
        If dialog.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            ' font
            value = dialog.Font
            CType(control, Label).Font = CType(value, Font)

            ' foreground
            CType(control, Label).ForeColor = dialog.Color
            ' If the chosen text colour equals the background, the background flips so the sample
            ' stays readable. For example, white text on white turns the background black, and any
            ' other colour on a matching background turns it white.
            If dialog.Color = CType(control, Label).BackColor Then
                If dialog.Color = Color.White Then
                    CType(control, Label).BackColor = Color.Black
                Else
                    CType(control, Label).BackColor = Color.White
                End If
            End If

            mParent.toolTip.SetToolTip(control, CType(value, Font).ToString)
            RaiseEvent OnValidateControl(control)
        End If

    End Sub

    ''' <summary>
    ''' After restoring the default, listeners are told as if the user had edited the control.
    ''' </summary>
    Private Sub ButtonReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Reset()
        RaiseEvent OnValidateControl(control)
    End Sub

    ''' <summary>
    ''' Listeners are notified first. The numeric check then applies only when the default is
    ''' numeric, is not a Boolean and the item is not a combo. For example, with a default of 10 and
    ''' text "abc", an error is shown and focus returns to the box.
    ''' </summary>
    Private Sub Validate_Control(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent OnValidateControl(sender)
        If IsNumeric(Me.defaultValue) And Not TypeOf Me.defaultValue Is Boolean And Not isCombo Then
            If Not IsNumeric(control.Text) Then
                Models.Application.ApplicationModel.AppMsgBox.ErrorMsg("error.invalid.value")
                control.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The dialog starts in defaultFolder made absolute. If value holds a path with a directory
    ''' part, that directory overrides it. For example, "C:\data\a.csv" opens C:\data with "a.csv"
    ''' preselected, while a bare "a.csv" keeps the default folder. Any exception is reported as a
    ''' file-not-found error.
    ''' </summary>
    Private Sub ButtonBrowseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim openFileDialog1 As New OpenFileDialog()

            openFileDialog1.InitialDirectory = ""

            If Not String.IsNullOrEmpty(defaultFolder) Then
                openFileDialog1.InitialDirectory = System.IO.Path.GetFullPath(defaultFolder)
            End If

            openFileDialog1.Filter = Me.fileFilter
            openFileDialog1.FilterIndex = 0
            ' RestoreDirectory puts the process's current directory back after the dialog closes.
            openFileDialog1.RestoreDirectory = True
            openFileDialog1.CheckFileExists = True
            openFileDialog1.CheckPathExists = True

            If TypeOf value Is String Then
                If Not String.IsNullOrEmpty(CType(value, String)) Then
                    If Not System.IO.Path.GetFileName(CType(value, String)).Trim = CType(value, String).Trim Then
                        openFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(CType(value, String))
                    End If
                    openFileDialog1.FileName = System.IO.Path.GetFileName(CType(value, String))
                End If
            End If

            If openFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                value = openFileDialog1.FileName
                control.Text = openFileDialog1.FileName
                mParent.toolTip.SetToolTip(control, openFileDialog1.FileName)
                RaiseEvent OnValidateControl(control)
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.ErrorMsg("error.file.not.found", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only Left is updated, for use after the column positions change. The position computed from
    ''' the select button is always replaced in the reset-button step, so extras follow the reset
    ''' button plus a gap of its height, or start at column 3. For example, a reset button at 300
    ''' that is 70 wide and 23 high puts the first extra at 393.
    ''' </summary>
    Public Sub UpdateControlPositions()
        Dim left As Integer
        If Not selectButton Is Nothing Then
            selectButton.Left = mParent.columns(2).left
            left = selectButton.Left + selectButton.Width + selectButton.Height
        Else
            left = mParent.columns(2).left
        End If

        If Not setDefaultButton Is Nothing Then
            setDefaultButton.Left = mParent.columns(3).left
            left = setDefaultButton.Left + setDefaultButton.Width + setDefaultButton.Height
        Else
            left = mParent.columns(3).left
        End If

        If extraControls.Count > 0 Then
            For Each control As Control In extraControls
                control.Left = left
                left += control.Width + control.Height
            Next
        End If
    End Sub
End Class
End Namespace
