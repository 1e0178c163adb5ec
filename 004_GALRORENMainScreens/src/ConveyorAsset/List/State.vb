' Immutable value telling whether the list currently has no grid data.
Namespace ConveyorAsset.List

  Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean
    Public Sub New(hasNoGridData As Boolean)
      Me.HasNoGridData = hasNoGridData
    End Sub
  End Structure
End Namespace
