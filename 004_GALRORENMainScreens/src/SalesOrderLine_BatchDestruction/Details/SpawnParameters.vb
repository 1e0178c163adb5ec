Namespace SalesOrderLine_BatchDestruction.Details

    ''' <summary>
    ''' Opens the batch destruction screen; callers pass no values. Written after
    ''' RepatAssetAction.Editor.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
