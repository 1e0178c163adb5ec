' Implements ISpawnParameters with two flags that the constructor sets to False; both properties
' are writable, so callers can set them afterwards.
Imports RalnoRo.WinForms.Interfaces

Namespace StockLocationMovement.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
