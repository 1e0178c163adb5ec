' Immutable value recording whether the grid has no data, set only through its constructor.
Namespace SalesOrderLine_CheckInChange.List

  Public Structure State

#Region "Constructors"

    Public Sub New(ByVal HasNoGridData As Boolean)
      Me.HasNoGridData = HasNoGridData
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property HasNoGridData As Boolean

#End Region

  End Structure

End Namespace
