' Spawn settings for SalesOrderLine_MoreWorkReq.List. Both flags start False, so a default
' instance reports no spawn call value and no visible-filter spawn call value.
Namespace SalesOrderLine_MoreWorkReq.List
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

	Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Public Sub New()
		HasSpawnCallValue = False
		HasVisibleFilterSpawnCallValue = False
	End Sub
End Class
End Namespace
