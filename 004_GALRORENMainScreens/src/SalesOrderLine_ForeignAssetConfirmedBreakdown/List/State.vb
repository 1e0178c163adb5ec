' Holds an immutable snapshot of list screen state, namely whether the grid has no data, set once
' through the constructor.
Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List
    Public Structure State

        Private _HasNoGridData As Boolean

        Public Sub New(
             ByVal HasNoGridData As Boolean
            )
            _HasNoGridData = HasNoGridData
        End Sub

        Public ReadOnly Property HasNoGridData As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property
    End Structure
End Namespace
