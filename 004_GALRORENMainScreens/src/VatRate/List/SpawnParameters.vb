' Spawn parameters for the VAT rate list, where both flags start False until a caller sets them.
Imports RalnoRo.WinForms.Interfaces


Namespace VatRate.List

	Public Class SpawnParameters
		Implements ISpawnParameters


		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


	End Class

End Namespace
