Namespace SalesOrderLine_Quarantine.List

    ''' <summary>
    ''' Spawn flags of the quarantine list; a launch value preselects the consignment client filter. Written after SalesOrderLine_ForeignAssetConfirmedDispatch.List.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ConsignmentClientID As Integer?
        ''' <summary>A launch value preselects the consignment client filter.</summary>
        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set(value As Integer?)
                _ConsignmentClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
