' Read-only structure recording whether the grid has no data.
Namespace ServiceContract.List
Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New( _
    HasNoGridData As Boolean
    )

        Me.HasNoGridData = HasNoGridData

    End Sub
End Structure
End Namespace
