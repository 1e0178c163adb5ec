' A plain ISpawnParameters implementation whose two flags start False until the caller sets them.
Imports RalnoRo.WinForms.Interfaces

Namespace AssetPreCheckIn.Details

Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
