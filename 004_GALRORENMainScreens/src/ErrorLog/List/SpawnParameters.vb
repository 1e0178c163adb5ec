Namespace ErrorLog.List

	''' <summary>
	''' The menu opens the error log with nothing to pass. Written after AssetCheckIn.List's.
	''' </summary>
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
