' Carries the row handle and banded column of a grid cell to event handlers. Both are set once in
' the constructor and exposed as public fields.
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid

Namespace Controls
''' <summary>
''' Row events EventArgs
''' </summary>
''' <remarks></remarks>
Public Class LinkCellEventArgs
	Inherits EventArgs
	Public rowHandle As Integer
	Public col As BandedGridColumn

	Public Sub New(rowHandle As Integer, col As BandedGridColumn)
		Me.rowHandle = rowHandle
		Me.col = col
	End Sub
End Class

End Namespace
