' Holds the spawn-call flags for the title list screen. The constructor sets both to False, so a
' screen opened without spawn values reports neither.
Namespace Title.List

  Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Properties"

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

    Sub New()
      Me.HasSpawnCallValue = False
      Me.HasVisibleFilterSpawnCallValue = False
    End Sub

  End Class

End Namespace
