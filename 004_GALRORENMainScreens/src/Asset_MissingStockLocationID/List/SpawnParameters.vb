' Carries two flags for the spawn-parameters interface, both False unless a caller sets them.
Namespace Asset_MissingStockLocationID.List

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Property [HasSpawnCallValue] As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Property [HasVisibleFilterSpawnCallValue] As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
