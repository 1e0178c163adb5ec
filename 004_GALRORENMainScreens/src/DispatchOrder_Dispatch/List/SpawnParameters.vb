' Carries two spawn flags for the dispatch list screen through ISpawnParameters, both False by
' default.
Imports RalnoRo.WinForms.Interfaces

Namespace DispatchOrder_Dispatch.List

    Public Class SpawnParameters : Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
