Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List
''' <summary>
''' Read-only snapshot; HasNoGridData is set only by the constructor. Written after
''' StockLocation_StockLocation.List.
''' </summary>
Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)
        Me.HasNoGridData = HasNoGridData
    End Sub

End Structure
End Namespace
