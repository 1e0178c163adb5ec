' Carries two spawn flags for a screen, both cleared on construction so no spawn value is assumed
' until a caller sets one.
Namespace DBUserRole.List
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Public Sub New()
    Me.HasSpawnCallValue = False
    Me.HasVisibleFilterSpawnCallValue = False
  End Sub

End Class
End Namespace
