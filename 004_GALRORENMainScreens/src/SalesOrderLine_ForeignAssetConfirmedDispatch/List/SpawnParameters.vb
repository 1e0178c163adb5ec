Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

    ''' <summary>
    ''' Spawn flags of the foreign asset dispatch and destruction list; a launch value preselects the originator client filter. Written after SalesOrderLine_ForeignAssetConfirmedBreakdown.List.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _OriginatorClientID As Integer?
        ''' <summary>A launch value preselects the originator client filter.</summary>
        Public Property OriginatorClientID As Integer?
            Get
                Return _OriginatorClientID
            End Get
            Set(value As Integer?)
                _OriginatorClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
