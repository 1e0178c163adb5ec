' Carries the values a spawn call passes in, with a flag telling whether a client ID was supplied.
Imports RalnoRo

Namespace Client.Details

  Public Class SpawnParameters
    Implements WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue() As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Integer? = Nothing
    Public Property ClientID() As Integer?
      Get
        Return _ClientID
      End Get
      Set(ByVal value As Integer?)
        _ClientID = value
        ' Setting Nothing leaves the flag as it was; this setter only ever raises it and never
        ' clears it.
        If value.HasValue Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property
  End Class

End Namespace
