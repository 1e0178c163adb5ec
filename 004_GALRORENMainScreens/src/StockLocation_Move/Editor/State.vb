' Holds two read-only flags, Add and Edit, which the constructor sets together.
Namespace StockLocation_Move.Editor
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public Sub New(ByVal Add As Boolean, ByVal [Edit] As Boolean)
		_Add = Add
		_Edit = Edit
	End Sub
End Structure
End Namespace
