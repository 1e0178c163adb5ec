' Holds the values a caller supplies to the stocktake item editor. Each setter stores its value
' and sets HasSpawnCallValue to True when the value is non-null. Assigning Nothing later does not
' reset the flag, so it records whether any value was ever supplied.
' HasVisibleFilterSpawnCallValue is not changed by these setters.
Imports RalnoRo.WinForms.Interfaces

Namespace StocktakeItem.Editor

Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ParentHandlingUnitStockLocationName As String = Nothing

	Public Property ParentHandlingUnitStockLocationName As String
		Get
			Return _ParentHandlingUnitStockLocationName
		End Get

		Set(value As String)
			_ParentHandlingUnitStockLocationName = value
			' An empty string still counts as a value here, because only Nothing leaves the flag
			' untouched.
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

	Private _StocktakeID As Integer?

	Public Property StocktakeID As Integer?
		Get
			Return _StocktakeID
		End Get

		Set(value As Integer?)
			_StocktakeID = value
			If value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _StocktakeStockLocationID As Integer?

	Public Property StocktakeStockLocationID As Integer?
		Get
			Return _StocktakeStockLocationID
		End Get

		Set(value As Integer?)
			_StocktakeStockLocationID = value
			If value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property


End Class

End Namespace
