' Holds a read-only flag recording whether the grid has no data.
Namespace AssetCheckIn.List

  Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean
    Public Sub New(noGridData As Boolean)
      Me.HasNoGridData = noGridData
    End Sub
  End Structure
End Namespace
