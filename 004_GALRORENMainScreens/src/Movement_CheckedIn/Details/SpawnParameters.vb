Namespace Movement_CheckedIn.Details

	''' <summary>
	''' Used to hold other forms initial parameters when their spawn functions fire.
	''' </summary>
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		''' <summary>
		''' This flag is not part of ISpawnParameters. Like HasSpawnCallValue, it starts False.
		''' </summary>
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
