' Repository item for the stylable lookup editor. It registers the editor under EditorName and
' holds the data source rows in Items for access by index. The rows' value member is resolved
' lazily by reflection and cached until the source or ValueMember changes. GetDataSourceRowIndex
' and GetDataSourceValue convert between a row index and that row's value.
Imports EvtaTro.Tools.Common.UI.DevEx.Repositories
Imports System.ComponentModel
Imports System.Reflection

Namespace Controls
Public Class PTRepositoryItemStylableLookUpEdit
    Inherits PTDevxRepositoryItemLookUpEdit

#Region "Member variable"

    Private m_items As IList = New ArrayList()
    Private m_valueMemberInfo As MemberInfo

#End Region

#Region "Some constants (for now)"

    Friend Const EditorName As String = "PTStylableLookUpEdit"

#End Region

#Region "Consructors and registration"

    ''' <summary>
    ''' Registering in the shared constructor makes the editor name known before this class is first
    ''' used.
    ''' </summary>
    Shared Sub New()
        RegisterEditor()
    End Sub

    Public Overrides ReadOnly Property EditorTypeName As String
        Get
            Return EditorName
        End Get
    End Property

    Public Shared Sub RegisterEditor()
        DevExpress.XtraEditors.Registrator.EditorRegistrationInfo.Default.Editors.Add(New DevExpress.XtraEditors.Registrator.EditorClassInfo(EditorName, GetType(PTStylableLookUpEdit), GetType(PTRepositoryItemStylableLookUpEdit), GetType(DevExpress.XtraEditors.ViewInfo.LookUpEditViewInfo), New DevExpress.XtraEditors.Drawing.ButtonEditPainter(), True))
    End Sub

#End Region

#Region "Overrides"

    Protected Overrides Sub OnDataSourceChanged()
        Dim listSource As IListSource = TryCast(DataSource, IListSource)
        If listSource IsNot Nothing Then
            ' An IListSource gives the list returned by GetList, or an empty list if that is
            ' Nothing, so Items is never Nothing.
            m_items = If(listSource.GetList(), New ArrayList())
        Else
            ' A source that is neither an IListSource nor an IList, including Nothing, also gives
            ' an empty list.
            m_items = If(TryCast(DataSource, IList), New ArrayList())
        End If
        ' The cached member belongs to the old rows' type, so it is cleared and looked up again on
        ' next use.
        m_valueMemberInfo = Nothing
        MyBase.OnDataSourceChanged()
    End Sub

    Protected Overrides Sub OnValueMemberChanged(oldValue As String, newValue As String)
        m_valueMemberInfo = Nothing
        MyBase.OnValueMemberChanged(oldValue, newValue)
    End Sub

#End Region

#Region "Internal/protected helpers"

    Private ReadOnly Property ValueMemberInfo As MemberInfo
        Get
            ' Resolved only when there is a value member and at least one row; with no rows it
            ' stays Nothing and is retried on the next call. The first row's type stands for all
            ' rows, and the first public member with exactly that name is taken.
            If (m_valueMemberInfo Is Nothing) AndAlso Not [String].IsNullOrEmpty(ValueMember) AndAlso (m_items.Count > 0) Then
                m_valueMemberInfo = m_items(0).[GetType]().GetMember(ValueMember).FirstOrDefault()
            End If
            Return m_valueMemberInfo
        End Get
    End Property

    Public ReadOnly Property Items As IList
        Get
            Return m_items
        End Get
    End Property

    Friend Function GetDataSourceRowIndex(value As Object) As Integer
        ' Linear scan that returns the first matching row, e.g. values 5, 7, 5 searched for 5 give
        ' 0; Object.Equals lets Nothing match Nothing, and no match gives -1.
        For i As Integer = 0 To m_items.Count - 1
            Dim item As Object = m_items(i)
            If Object.Equals(GetDataSourceValue(item), value) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Friend Function GetDataSourceValue(rowIndex As Integer) As Object
        ' No bounds check here; the editor's SelectedIndex setter passes only indexes inside
        ' Items.
        Return GetDataSourceValue(m_items(rowIndex))
    End Function

    Private Function GetDataSourceValue(item As Object) As Object
        If [String].IsNullOrEmpty(ValueMember) Then
            Return item
        End If

        ' If the member is not found, or is neither a property nor a field, every row's value is
        ' Nothing.
        If ValueMemberInfo IsNot Nothing Then
            Dim valueProperty = TryCast(ValueMemberInfo, PropertyInfo)
            If valueProperty IsNot Nothing Then
                Return valueProperty.GetValue(item)
            End If
            Dim valueField = TryCast(ValueMemberInfo, FieldInfo)
            If valueField IsNot Nothing Then
                Return valueField.GetValue(item)
            End If
        End If

        Return Nothing
    End Function

#End Region
End Class
End Namespace
