Imports ProTrader.Controls

Namespace Base

    ''' <summary>
    ''' One page of the Customise display screen: its items (PTPreferenceItem), one a row, laid
    ''' out on the screen's right panel in columns: the item's text, its editor, the select button,
    ''' the reset button and the extra controls. A change made in an editor raises OnChanged.
    ''' </summary>
    Public Class PTPreferencePanel

        ''' <summary>Where a column starts and how wide it is, in the panel's pixels.</summary>
        Public Class PreferenceColumn
            Public left As Integer
            Public width As Integer
        End Class

        Private Const Margin As Integer = 8
        Private Const EditorWidth As Integer = 160
        Private Const RowHeight As Integer = 30

        Public ReadOnly panel As PTXtraPanel
        Public ReadOnly toolTip As PTStylableToolTip
        Public Strings As Strings.PTStrings
        Public ReadOnly columns As PreferenceColumn() = Enumerable.Range(0, 5).Select(Function(i) New PreferenceColumn).ToArray()
        ''' <summary>Whether an item has select or reset buttons, so the extra controls come after them.</summary>
        Public thereAreControls As Boolean

        Private ReadOnly mItems As New List(Of PTPreferenceItem)
        Private mControlsCreated As Boolean

        Public Event OnChanged(ByVal sender As Object)

        Public Sub New(ByVal panel As PTXtraPanel, ByVal toolTip As PTStylableToolTip)
            Me.panel = panel
            Me.toolTip = toolTip
            Strings = Main.Main.Strings
        End Sub

        Public ReadOnly Property items As IEnumerable(Of PTPreferenceItem)
            Get
                Return mItems
            End Get
        End Property

        ''' <summary>A new row named by the text of key; its changes raise OnChanged.</summary>
        Public Function AddNewItem(ByVal key As String) As PTPreferenceItem
            Dim item As New PTPreferenceItem(Me, key)
            AddHandler item.OnValidateControl, Sub(sender) RaiseEvent OnChanged(sender)
            mItems.Add(item)
            Return item
        End Function

        ''' <summary>A node named key, showing its text, that opens this page.</summary>
        Public Sub AddNewNode(ByVal nodes As TreeNodeCollection, ByVal key As String)
            nodes.Add(key, Strings.GetValue(key)).Tag = Me
        End Sub

        ''' <summary>
        ''' Sizes the columns to the texts: the longest item text, the editors, the widest select
        ''' and reset button texts.
        ''' </summary>
        Public Sub SetColumns()
            Dim textWidth As Func(Of String, Integer) = Function(text) TextRenderer.MeasureText(If(text, ""), panel.Font).Width
            Dim buttonWidth As Integer = Margin * 2 + {"button.select.color", "button.select.font", "button.browse"}.Max(Function(k) textWidth(Strings.GetValue(k)))
            Dim widths As Integer() = {mItems.Select(Function(i) textWidth(i.Text)).DefaultIfEmpty(0).Max() + Margin, EditorWidth, buttonWidth, Margin * 2 + textWidth(Strings.GetValue("button.reset")), 0}
            Dim left As Integer = Margin
            For i As Integer = 0 To columns.Length - 1
                columns(i).left = left
                columns(i).width = widths(i)
                left += widths(i) + Margin
            Next
            thereAreControls = mItems.Any(Function(i) i.hasButton)
            If mControlsCreated Then
                For Each item As PTPreferenceItem In mItems
                    item.UpdateControlPositions()
                Next
            End If
        End Sub

        ''' <summary>Puts the page's rows on the panel, one under the other.</summary>
        Public Sub CreateControls()
            SetColumns()
            Dim top As Integer = Margin
            For Each item As PTPreferenceItem In mItems
                item.CreateControl(top)
                top += RowHeight
            Next
            mControlsCreated = True
        End Sub

        ''' <summary>Reads the editors' values into the items.</summary>
        Public Sub UpdateValues()
            For Each item As PTPreferenceItem In mItems
                item.UpdateValue()
            Next
        End Sub

        ''' <summary>Hands every item's value to its OnSave handler.</summary>
        Public Sub Save()
            For Each item As PTPreferenceItem In mItems
                item.Save()
            Next
        End Sub

    End Class

End Namespace
