Namespace SalesOrderLine_RepatAssetDispatchDestruction.List

    ''' <summary>
    ''' Opens the repat dispatch-or-destroy list on one owner client filter. Written from its caller
    ''' (SalesOrderLine_RepatSummary.List) after RepatAssetAction.Editor.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _CompositeOwnerClientID As Integer? = Nothing
        Public Property CompositeOwnerClientID As Integer?
            Get
                Return _CompositeOwnerClientID
            End Get
            Set(value As Integer?)
                _CompositeOwnerClientID = value
                ' The owner client is a visible filter value, so both flags turn on. A Nothing value
                ' is stored but leaves the flags as they were.
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
