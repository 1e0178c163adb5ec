Namespace StocktakeStockLocation_StockCage.Editor

	''' <summary>
	''' Represents the state of the screen's fields
	''' </summary>
	Public Structure State
		''' <summary>
		''' Add and Edit flags describing the screen's field state.
		''' </summary>
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public Sub New(Add As Boolean, Edit As Boolean)
			_Add = Add
			_Edit = Edit
		End Sub
	End Structure

End Namespace
