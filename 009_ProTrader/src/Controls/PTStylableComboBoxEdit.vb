' A DevExpress combo box editor with a WinForms-ComboBox-like surface (DataSource, Items,
' DropDownStyle) that follows the workspace window style. The constructor applies the style and
' subscribes UpdateStyle to the workspace OnStyleChange event. Dispose removes that handler and
' the DrawItem handler. DataSource copies the rows into the item collection when it is assigned
' and does not bind to the source, so later changes to the source list do not show.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports DevExpress.XtraEditors.Repository
Imports System.ComponentModel
Imports PT = ProTrader
Imports PTPres = PTPresentation



Namespace Controls
Public Class PTStylableComboBoxEdit
    Inherits PTDevxComboBoxEdit

#Region "Constructors"

    'Default constructor
    Public Sub New()
        UpdateStyle()
        ' The workspace event keeps a reference to this control until Dispose removes the handler.
        AddHandler PT.Main.workspace.OnStyleChange, New PT.workspace.PTWorkspace.OnStyleChangeEventHandler(AddressOf UpdateStyle)
    End Sub

#End Region

#Region "ComboBox like properties"
#Region "Public Properties"

    ''' <summary>
    ''' The getter returns the editor's item collection, not the object that was last assigned.
    ''' </summary>
    Public Property DataSource As Object
        Get
            'return same editor items than comboBox items
            Return Properties.Items
        End Get
        Set(value As Object)
            ' Nothing is ignored and leaves the current items in place.
            If value IsNot Nothing Then
                If Not (TypeOf value Is IList) AndAlso Not (TypeOf value Is IListSource) Then
                    Throw New System.ArgumentException("Complex DataBinding accepts as a data source either an IList or an IListSource.")
                Else
                    ' Assigning Items to itself is skipped, because Clear would empty that list
                    ' before AddRange could copy it.
                    If Not Object.ReferenceEquals(value, Properties.Items) Then
                        'clear all comboitems until new datasource
                        Properties.Items.Clear()
                        If TypeOf value Is IList Then
                            'bind via ilist
                            Properties.Items.AddRange(DirectCast(value, IList))
                        Else
                            'bind via ilistsource
                            Dim source As IListSource = DirectCast(value, IListSource)
                            ' An IListSource with a list collection leaves the items empty.
                            If Not source.ContainsListCollection Then
                                Properties.Items.AddRange(source.GetList())
                            End If
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Items As ComboBoxItemCollection
        Get
            Return Properties.Items
        End Get
    End Property

    ''' <summary>
    ''' Standard reads as DropDown and HideTextEditor as DropDownList; any other text style reads as
    ''' Simple.
    ''' </summary>
    Public Property DropDownStyle As ComboBoxStyle
        Get
            Select Case CType(Properties, RepositoryItemButtonEdit).TextEditStyle
                Case TextEditStyles.Standard
                    Return ComboBoxStyle.DropDown
                Case TextEditStyles.HideTextEditor
                    Return ComboBoxStyle.DropDownList
                Case Else
                    Return ComboBoxStyle.Simple
            End Select
        End Get
        Set(value As ComboBoxStyle)
            ' Simple and any other value are stored as Standard, so they read back as DropDown.
            Select Case value
                Case ComboBoxStyle.DropDown
                    CType(Properties, RepositoryItemButtonEdit).TextEditStyle = TextEditStyles.Standard
                Case ComboBoxStyle.DropDownList
                    CType(Properties, RepositoryItemButtonEdit).TextEditStyle = TextEditStyles.HideTextEditor
                Case Else
                    CType(Properties, RepositoryItemButtonEdit).TextEditStyle = TextEditStyles.Standard
            End Select
        End Set
    End Property

#End Region
#End Region

#Region "Style"
#Region "Events"

    ''' <summary>
    ''' A new delegate removes the handler because delegates to the same method on the same instance
    ''' compare equal.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            RemoveHandler DrawItem, New ListBoxDrawItemEventHandler(AddressOf OnDrawItem)
            RemoveHandler PT.Main.workspace.OnStyleChange, New PT.workspace.PTWorkspace.OnStyleChangeEventHandler(AddressOf UpdateStyle)
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Item drawing"
    'Create owner drawn items of (drop down) comboBox
    Private Sub OnDrawItem(sender As Object, e As ListBoxDrawItemEventArgs)
        'check if item is highlighted or selected
        If (e.State And (DrawItemState.HotLight Or DrawItemState.Selected)) <> 0 Then
            ' The style is read at draw time, so highlighted rows use the current colors; other
            ' rows keep the drop-down appearance set in UpdateStyle.
            Dim style = PT.Main.workspace.styles.window
            e.Appearance.BackColor = style.dropDownHighlightColor.ToColor()
            e.Appearance.ForeColor = style.textBoxFont.foreColor.ToColor()
            style = Nothing
        End If
    End Sub

#End Region

#Region "UpdateStyle method"
    ''' <summary>
    ''' Called by the constructor and on every workspace style change. Removing OnDrawItem before
    ''' adding it back keeps a single subscription; without the removal, each style change would add
    ''' another handler.
    ''' </summary>
    Friend Sub UpdateStyle()
        'remove handler for drawing items.
        RemoveHandler DrawItem, New ListBoxDrawItemEventHandler(AddressOf OnDrawItem)

        'update the styling
        Dim style = PT.Main.workspace.styles.window
        Dim currentStyle = style

        'normal editor state
    Properties.Appearance.Options.UseFont = True
    ' textBoxFont supplies the font and fore color for all four states; only the back color
    ' differs, textBoxBackColor for normal and drop-down, textBoxReadOnlyBackColor for read-only
    ' and disabled.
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
        ScrollBarStyle = style
        ' With the default look and feel turned off, the control paints with these Style3D
        ' settings instead of the application-wide ones.
        LookAndFeel.UseWindowsXPTheme = False
        LookAndFeel.UseDefaultLookAndFeel = False
        LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D

        'Add handler for drawing items of (drop down) comboBox
        AddHandler DrawItem, New ListBoxDrawItemEventHandler(AddressOf OnDrawItem)
    End Sub
#End Region
#End Region

End Class
End Namespace
