' Spawn options for the list screen. Both flags default to False, and the constructor sets nothing
' else.
Imports RalnoRo.WinForms.Interfaces
Namespace DestructionPermit.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()

    End Sub

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
