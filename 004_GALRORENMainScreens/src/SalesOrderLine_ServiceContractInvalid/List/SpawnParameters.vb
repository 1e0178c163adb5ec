Namespace SalesOrderLine_ServiceContractInvalid.List

    ''' <summary>
    ''' Filter values a caller passes when opening the invalid service contract list (written after SalesOrderLine_ForeignAssetDecisionReview.List).
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ConsignmentClientID As Integer? = Nothing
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
