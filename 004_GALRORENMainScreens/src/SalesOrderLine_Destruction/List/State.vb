' Written for SalesOrderLine_Destruction.List from its caller (BusinessLogic.GetState/RefreshState),
' following the State structures of the sibling list screens (SalesOrderLine_CheckInChange.List).
Namespace SalesOrderLine_Destruction.List

  ''' <summary>
  ''' Immutable snapshot: HasInvalidGrid is set only by the constructor.
  ''' </summary>
  Public Structure State

    Public Sub New(ByVal HasInvalidGrid As Boolean)
      Me.HasInvalidGrid = HasInvalidGrid
    End Sub

    ''' <summary>True while the grid's cached data is cleared (every filter change clears it).</summary>
    Public ReadOnly Property HasInvalidGrid As Boolean

  End Structure

End Namespace
