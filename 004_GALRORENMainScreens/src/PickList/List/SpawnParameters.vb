' Carries two spawn flags for the pick list screen, both false until set.
Imports RalnoRo.WinForms.Interfaces

Namespace PickList.List
    Public Class SpawnParameters : Implements ISpawnParameters
        ''' <summary>
        ''' Sets both flags false explicitly, matching their Boolean default.
        ''' </summary>
        Public Sub New()
            HasSpawnCallValue = False

            HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class
End Namespace
