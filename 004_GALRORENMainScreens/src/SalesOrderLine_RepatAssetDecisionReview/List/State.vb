' Immutable value recording whether the grid has no data, set only in its constructor.
Namespace SalesOrderLine_RepatAssetDecisionReview.List

  Public Structure State

#Region "Grid Data"

#End Region

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
    End Sub

  End Structure

End Namespace
