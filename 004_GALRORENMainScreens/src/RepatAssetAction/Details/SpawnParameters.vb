' Carries the repatriation action ID that opens the details screen on one action. Setting a
' non-null ID also sets HasSpawnCallValue. Setting Nothing afterwards leaves the flag True.
Namespace RepatAssetAction.Details

    ''' <summary>
    ''' Opens the repatriation action details screen on one action. Written from its callers
    ''' (SalesOrderLine_RepatSummary.List, Asset.Details) after RepatAssetAction.Editor.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False, and only HasSpawnCallValue is raised, by the ID setter below.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _RepatAssetActionID As Integer? = Nothing
        Public Property RepatAssetActionID As Integer?
            Get
                Return _RepatAssetActionID
            End Get
            Set(value As Integer?)
                _RepatAssetActionID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
