' Carries two settable Boolean flags for ISpawnParameters; each starts False on a new instance
' until a caller assigns it.
Imports RalnoRo.WinForms.Interfaces

Namespace ConveyorTestHarness.Details
Public Class SpawnParameters : Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
End Class
End Namespace
