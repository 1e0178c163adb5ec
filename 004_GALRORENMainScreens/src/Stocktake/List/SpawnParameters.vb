' Carries the settings for opening the stocktake list screen through ISpawnParameters; a new
' instance starts with both spawn-call flags False, and callers set them as needed.
Namespace Stocktake.List

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()

            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False

        End Sub

        'Put custom properties here, for example:

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
