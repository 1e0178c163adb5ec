' Carries the two Boolean flags that ISpawnParameters requires, and a new instance starts with
' both set to False.
Imports RalnoRo.WinForms.Interfaces

Namespace Contact_RepatAssetAllOwnerRecipient.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Sub New()
            ' These assignments match the Boolean default, so the constructor only makes the
            ' starting state explicit.
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

    End Class
End Namespace
