' Carries two flags for the ISpawnParameters interface. The constructor sets both to False, so a
' new instance reports no spawn values until a caller sets them.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers


Namespace AssetModel.List
Public Class SpawnParameters
    Implements Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

End Class
End Namespace
