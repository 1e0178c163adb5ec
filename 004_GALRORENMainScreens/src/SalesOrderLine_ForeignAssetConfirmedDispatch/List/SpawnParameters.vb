Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

    ''' <summary>
    ''' Spawn flags of the foreign asset dispatch and destruction list; it is opened with none set. Written after SalesOrderLine_ForeignAssetConfirmedBreakdown.List.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
