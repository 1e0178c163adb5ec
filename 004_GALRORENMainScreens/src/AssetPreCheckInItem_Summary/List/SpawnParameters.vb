Imports RalnoRo.WinForms.Interfaces

Namespace AssetPreCheckInItem_Summary.List
''' <summary>
''' Values passed in by a screen that opens this one. Written after AssetPreCheckInItem_Full.List's
''' SpawnParameters; this screen reads only the two flags, which stay False until a caller sets them.
''' </summary>
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
