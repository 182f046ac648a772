Namespace Controls
''' <summary>
''' Cellule d un tableau de donnees
''' </summary>
''' <remarks></remarks>
Public Class PTGridCell
	Public Value As Object

	''' <summary>
	''' Initializes a new instance of the <see cref="PTGridCell"/> class.
	''' </summary>
	''' <param name="value">The value.</param>
	Public Sub New(ByVal value As Object)
		Me.Value = value
	End Sub

	''' <summary>
	''' Returns a <see cref="System.String"/> that represents this instance.
	''' </summary>
	''' <returns>
	''' A <see cref="System.String"/> that represents this instance.
	''' </returns>
	Public Overrides Function ToString() As String
		' Returns Nothing, not an empty string, when there is no value.
		Return If(Me.Value IsNot Nothing, Me.Value.ToString(), Nothing)
	End Function

	''' <summary>
	''' Serves as a hash function for a particular type. <see cref="GetHashCode"/> is suitable for use in hashing algorithms and data structures like a hash table.
	''' </summary>
	''' <returns>
	''' A hash code for the current <see cref="PTGridCell"/>.
	''' </returns>
	Public Overrides Function GetHashCode() As Integer
		If Me.Value IsNot Nothing Then
			Return Me.Value.GetHashCode()
		End If
		' Fixed hash for an empty cell, so all empty cells hash alike, as Equals treats them as
		' equal.
		Return 17
	End Function

	''' <summary>
	''' Determines whether the specified <see cref="System.Object"/> is equal to this instance.
	''' </summary>
	''' <param name="obj">The <see cref="System.Object"/> to compare with this instance.</param>
	''' <returns>
	'''   <c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.
	''' </returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		' Objects that are not a PTGridCell become Nothing and compare unequal.
		Return Equals(TryCast(obj, PTGridCell))
	End Function

	''' <summary>
	''' Determines whether the specified <see cref="PTGridCell"/> is equal to this instance.
	''' </summary>
	''' <param name="obj">The <see cref="PTGridCell"/> to compare with this instance.</param>
	''' <returns>
	'''   <c>true</c> if the specified <see cref="PTGridCell"/> is equal to this instance; otherwise, <c>false</c>.
	''' </returns>
	Public Overloads Function Equals(ByVal obj As PTGridCell) As Boolean
		' If parameter cannot be cast to PTGridCell return false.
		If obj Is Nothing Then
			Return False
		End If

		If Object.ReferenceEquals(obj, Me) Then
			Return True
		End If

		' Two empty cells are equal.
		If Me.Value Is Nothing AndAlso obj.Value Is Nothing Then
			Return True
		ElseIf (Me.Value IsNot Nothing) AndAlso (obj.Value IsNot Nothing) Then
			' if values are Of same type and equals
			If Me.Value.[GetType]().Equals(obj.Value.[GetType]()) AndAlso Me.Value.ToString() = obj.Value.ToString() Then
				Return True
			Else
				Return Me.Value.Equals(obj.Value)
			End If
		Else
			Return False
		End If
	End Function
End Class

''' <summary>
''' Ligne d'un tableau de donnees
''' </summary>
''' <remarks></remarks>
Public Class PTGridRow
	Inherits Dictionary(Of String, PTGridCell)

	''' <summary>
	''' Raw values are wrapped in a cell. This indexer applies only through a PTGridRow reference.
	''' Through a Dictionary reference, the base indexer is used.
	''' </summary>
	Default Public Shadows Property Item(key As String) As Object
		Get
			Return MyBase.Item(key)
		End Get
		Set
			' A given cell replaces the stored one. Any other value updates the existing cell in
			' place, so code holding that cell sees the change.
			If TypeOf value Is PTGridCell Then
				MyBase.Item(key) = DirectCast(value, PTGridCell)
			Else
				Me.Upsert(key, value)
			End If
		End Set
	End Property

	''' <summary>
	''' The default property under the name some forms use.
	''' </summary>
	Public Property idxValue(key As String) As Object
		Get
			Return Me.Item(key)
		End Get
		Set(value As Object)
			Me.Item(key) = value
		End Set
	End Property

	''' <summary>
	''' Like Dictionary.Add, throws when the key already exists.
	''' </summary>
	Public Shadows Sub Add(key As String, value As Object)
		If TypeOf value Is PTGridCell Then
			MyBase.Add(key, DirectCast(value, PTGridCell))
		Else
			MyBase.Add(key, New PTGridCell(value))
		End If
	End Sub

	''' <summary>
	''' Ajoute ou modifie un element
	''' </summary>
	''' <param name="key"></param>
	''' <param name="value"></param>
	''' <remarks></remarks>
	Private Sub Upsert(key As String, value As Object)
		' Verifie si l'element existe
		Dim cell As PTGridCell = Nothing
		If Not Me.TryGetValue(key, cell) Then
			MyBase.Add(key, New PTGridCell(value))
		Else
			' Modifie l'element
			If cell IsNot Nothing Then
				cell.Value = value
			Else
				' An entry stored as Nothing gets a new cell.
				Me.Item(key) = New PTGridCell(value)
			End If
		End If

	End Sub

	''' <summary>
	''' Verifie si le tableau est egale au tableau passee en parametre
	''' </summary>
	''' <param name="obj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overloads Function [Equals](ByVal obj As PTGridRow) As Boolean

		If obj Is Nothing Then
			Return False
		End If

		If Object.ReferenceEquals(Me, obj) Then
			Return True
		End If

		' Equal counts plus every key of obj found here means both rows have the same key set.
		If Me.Count <> obj.Count Then
			Return False
		End If

		'Check if all values are equals
		For Each kvp As KeyValuePair(Of String, PTGridCell) In obj
			Dim pTGridCell As PTGridCell = Nothing
			If Not Me.TryGetValue(kvp.Key, pTGridCell) Then
				Return False
			ElseIf Not pTGridCell.Equals(kvp.Value) Then
				Return False
			End If
		Next

		Return True
	End Function


End Class

''' <summary>
''' Tableau de donnees
''' </summary>
''' <remarks></remarks>
Public Class PTGridTable
	Inherits List(Of PTGridRow)
End Class
End Namespace
