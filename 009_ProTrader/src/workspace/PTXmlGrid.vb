Namespace workspace

    ''' <summary>
    ''' The layout of a grid kept in the workspace: each column's place, width, visibility and
    ''' sorting. Two layouts are equal when all their columns are.
    ''' </summary>
    Public Class PTXmlGrid

        Public columns As New List(Of PTXmlGridColumn)

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As PTXmlGrid = TryCast(obj, PTXmlGrid)
            Return other IsNot Nothing AndAlso columns.SequenceEqual(other.columns)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return columns.Count
        End Function

    End Class

    Public Class PTXmlGridColumn
        Public name As String
        Public visible As Boolean
        Public visibleIndex As Integer
        Public width As Integer
        Public sortIndex As Integer = -1
        Public sortOrder As Integer

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As PTXmlGridColumn = TryCast(obj, PTXmlGridColumn)
            Return other IsNot Nothing AndAlso name = other.name AndAlso visible = other.visible AndAlso
                visibleIndex = other.visibleIndex AndAlso width = other.width AndAlso
                sortIndex = other.sortIndex AndAlso sortOrder = other.sortOrder
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(name, "").GetHashCode()
        End Function
    End Class

End Namespace
