' Carries two flags through the ISpawnParameters interface, and both start False.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPriceReview_FullList.List

	Public Class SpawnParameters : Implements ISpawnParameters

		''' <summary>
		''' A freshly built instance reports neither kind of spawn call value until a caller sets
		''' one.
		''' </summary>
		Public Sub New()
			HasSpawnCallValue = False
			HasVisibleFilterSpawnCallValue = False
		End Sub

		Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
