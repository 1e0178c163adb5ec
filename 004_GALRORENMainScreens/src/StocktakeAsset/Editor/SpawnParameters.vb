' Carries optional values passed to the stocktake asset editor when it is spawned, and flags
' whether any of them was supplied.
Namespace StocktakeAsset.Editor
	Public Class SpawnParameters

		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Properties"

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "Properties with Related Spawn Values"

		Private _StocktakeID As Integer? = Nothing
		Public Property StocktakeID As Integer?
			Get
				Return _StocktakeID
			End Get
			Set(value As Integer?)
				_StocktakeID = value
				' Setting either ID to a value sets HasSpawnCallValue to True. Assigning Nothing
				' afterwards leaves the flag True, so it shows that a value was set at some point,
				' not that one is set now.
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property
		Private _StocktakeStockLocationID As Integer? = Nothing
		Public Property StocktakeStockLocationID As Integer?
			Get
				Return _StocktakeStockLocationID
			End Get
			Set(value As Integer?)
				_StocktakeStockLocationID = value
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

#End Region

	End Class
End Namespace
