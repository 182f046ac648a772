' Wraps a PTStylableComboBoxEdit in a ToolStripControlHost so that the editor can sit in a
' ToolStrip. Items, DropDownStyle and SelectedItem pass straight through to the hosted editor. Its
' SelectedIndexChanged is re-raised from the host, subscribed when the host hooks the control's
' events and detached on Dispose.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Namespace Controls
Public Class PTStylableToolStripComboBox
    Inherits ToolStripControlHost

    Public Event SelectedIndexChanged As EventHandler

    Public Sub New()
        MyBase.New(New PTStylableComboBoxEdit())
    End Sub

    ''' <summary>
    ''' TryCast returns Nothing if the hosted control is of another type; the pass-through members
    ''' would then throw, although the constructor always hosts a PTStylableComboBoxEdit.
    ''' </summary>
    Public ReadOnly Property ComboBox() As PTStylableComboBoxEdit
        Get
            Return TryCast(Me.Control, PTStylableComboBoxEdit)
        End Get
    End Property

    Public ReadOnly Property Items() As ComboBoxItemCollection
        Get
            Return ComboBox.Items
        End Get
    End Property

    Public Property DropDownStyle() As ComboBoxStyle
        Get
            Return ComboBox.DropDownStyle
        End Get
        Set(value As ComboBoxStyle)
            ComboBox.DropDownStyle = value
        End Set
    End Property

    Public Property SelectedItem() As Object
        Get
            Return ComboBox.SelectedItem
        End Get
        Set(value As Object)
            ComboBox.SelectedItem = value
        End Set
    End Property

    ''' <summary>
    ''' ToolStripControlHost calls this for the hosted control; the base subscription runs first,
    ''' and then the editor's index change is forwarded.
    ''' </summary>
    Protected Overrides Sub OnSubscribeControlEvents(control As Control)
        MyBase.OnSubscribeControlEvents(control)
        Dim combo As PTStylableComboBoxEdit = TryCast(control, PTStylableComboBoxEdit)
        If combo IsNot Nothing Then
            AddHandler combo.SelectedIndexChanged, AddressOf OnSelectedIndexChanged
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Me.ComboBox IsNot Nothing Then
            RemoveHandler Me.ComboBox.SelectedIndexChanged, AddressOf OnSelectedIndexChanged
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' The sender passed on is the hosted editor, not this host, so handlers that cast sender must
    ''' expect PTStylableComboBoxEdit.
    ''' </summary>
    Protected Overridable Sub OnSelectedIndexChanged(sender As Object, e As EventArgs)
        RaiseEvent SelectedIndexChanged(sender, e)
    End Sub
End Class
End Namespace
