' Carries the check-in record key given to Configuration.Initialise; DataBinder copies
' AssetCheckInID into Fields on the first refresh.
Imports RalnoRo.WinForms.Interfaces

Namespace AssetCheckIn.Editor
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _AssetCheckInID As Integer? = Nothing
  Public Property AssetCheckInID As Integer?
    Get
      Return Me._AssetCheckInID
    End Get
    Set(value As Integer?)
      Me._AssetCheckInID = value
      ' Only a value sets HasSpawnCallValue; assigning Nothing later leaves the flag True.
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
    End Set
  End Property

End Class
End Namespace
