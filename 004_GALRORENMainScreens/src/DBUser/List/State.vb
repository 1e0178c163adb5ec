Namespace DBUser.List

  ''' <summary>
  ''' The list's state: whether the grid has no rows (Export is then disabled). Written after
  ''' AssetCheckIn.List's State.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean
    Public Sub New(noGridData As Boolean)
      Me.HasNoGridData = noGridData
    End Sub
  End Structure
End Namespace
