' Holds optional values for spawning the service contract list, with flags telling the screen
' whether a spawn value and a visible filter value were supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceContract.List
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Sub New()
  End Sub

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ClientID As Integer?
  Public Property ClientID As Integer?
    Get
      Return Me._ClientID
    End Get
    Set(value As Integer?)
      Me._ClientID = value
      ' Assigning Nothing never resets either flag, so once set they stay True.
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
      If value.HasValue Then
        Me.HasVisibleFilterSpawnCallValue = True
      End If
    End Set
  End Property

End Class
End Namespace
