' Holds the two flags the ISpawnParameters interface asks for; both start as False until a caller
' sets them.
Imports RalnoRo.WinForms.Interfaces

Namespace SIMIMEI_Recovery.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue


        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class
End Namespace
