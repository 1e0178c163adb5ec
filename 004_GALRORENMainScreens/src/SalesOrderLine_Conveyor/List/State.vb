' Holds one read-only flag saying whether the grid is invalid.
Namespace SalesOrderLine_Conveyor.List
	Public Structure State

		Public ReadOnly Property HasInvalidGrid() As Boolean

		Sub New(ByVal HasInvalidGrid As Boolean)
			_HasInvalidGrid = HasInvalidGrid
		End Sub

	End Structure

End Namespace
