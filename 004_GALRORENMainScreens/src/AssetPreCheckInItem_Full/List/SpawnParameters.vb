' Carries optional filter values passed when the pre-check-in item list is spawned, plus two flags
' telling the screen that such values exist. Each nullable setter stores its value and, when the
' value is present, raises both flags. Assigning Nothing never lowers the flags, so once set they
' stay True unless they are assigned directly.
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common


Namespace AssetPreCheckInItem_Full.List
Public Class SpawnParameters
  Implements ISpawnParameters

  ''' <summary>
  ''' Both flags start False, so a new instance reports no spawn values until a filter setter
  ''' receives one.
  ''' </summary>
  Private _HasSpawnCallValue As Boolean = False
  Private _HasVisibleFilterSpawnCallValue As Boolean = False

  Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Get
      Return _HasSpawnCallValue
    End Get
    Set(value As Boolean)
      _HasSpawnCallValue = value
    End Set
  End Property

  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Get
      Return _HasVisibleFilterSpawnCallValue
    End Get
    Set(value As Boolean)
      _HasVisibleFilterSpawnCallValue = value
    End Set
  End Property

  Private _AddedFromDate As Date? = Nothing
  Public Property AddedFromDate As Date?
    Get
      Return _AddedFromDate
    End Get
    Set(ByVal value As Date?)
      _AddedFromDate = value
      ' Example: setting AddedFromDate to a date makes HasSpawnCallValue and
      ' HasVisibleFilterSpawnCallValue True; a later AddedFromDate = Nothing keeps both True.
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
      If value.HasValue Then
        Me.HasVisibleFilterSpawnCallValue = True
      End If
    End Set
  End Property
  Private _AddedToDate As Date? = Nothing
  Public Property AddedToDate As Date?
    Get
      Return _AddedToDate
    End Get
    Set(ByVal value As Date?)
      _AddedToDate = value
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
      If value.HasValue Then
        Me.HasVisibleFilterSpawnCallValue = True
      End If
    End Set
  End Property
  Private _FilterAssetPreCheckInStatusID As Integer? = Nothing
  Public Property FilterAssetPreCheckInStatusID As Integer?
    Get
      Return _FilterAssetPreCheckInStatusID
    End Get
    Set(ByVal value As Integer?)
      _FilterAssetPreCheckInStatusID = value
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
