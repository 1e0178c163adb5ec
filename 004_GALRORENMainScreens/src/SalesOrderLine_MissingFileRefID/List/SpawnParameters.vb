' Implements ISpawnParameters with two flags that both start False, so a new instance reports
' neither kind of spawn call value.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_MissingFileRefID.List
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
