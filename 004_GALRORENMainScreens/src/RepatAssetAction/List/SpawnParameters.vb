' Carries two Boolean spawn flags through the ISpawnParameters interface, and both stay False
' until a caller sets them.
Imports RalnoRo.WinForms.Interfaces

Namespace RepatAssetAction.List
Public Class SpawnParameters
  Implements ISpawnParameters

#Region "Properties"

#Region "ISpawnParameters"

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

  ''' <summary>
  ''' This flag is set independently of HasSpawnCallValue, since nothing in this class links the
  ''' two.
  ''' </summary>
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region ' ISpawnParameters

#End Region ' Properties

End Class
End Namespace
