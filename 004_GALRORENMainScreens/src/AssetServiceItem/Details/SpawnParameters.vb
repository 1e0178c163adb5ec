' Carries the optional spawn value through ISpawnParameters. Assigning a sales order line ID that
' has a value turns on both spawn flags, which start False.
Namespace AssetServiceItem.Details
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Sub New()
  End Sub

  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _SalesOrderLineID As Integer? = Nothing
  Public Property SalesOrderLineID As Integer?
    Get
      Return Me._SalesOrderLineID
    End Get
    Set(value As Integer?)
      Me._SalesOrderLineID = value
      ' The flags are only ever set here, never cleared, so assigning Nothing after a value leaves
      ' both True.
      If value.HasValue Then Me.HasSpawnCallValue = True
      If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
