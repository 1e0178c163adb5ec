' Carries the options a caller passes when opening the service contract details screen: which tab
' to show, a model group id and a service contract id. Each setter also raises the
' ISpawnParameters flags, so the screen can tell whether any spawn value was given without
' checking each property.
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceContract.Details

  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Both flags start False and the setters below only ever set them to True; assigning Nothing
    ''' or False to a property later leaves a raised flag as it was.
    ''' </summary>
    Private _HasSpawnCallValue As Boolean = False
    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Private _IsModelGroupItemTab As Boolean? = False
    Public Property IsModelGroupItemTab() As Boolean?
      Get
        Return _IsModelGroupItemTab
      End Get
      Set(value As Boolean?)
        _IsModelGroupItemTab = value
        ' A Nothing value acts as False here, so only an explicit True raises the flag.
        If value Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property

    Private _IsServiceContractItemTab As Boolean? = False
    Public Property IsServiceContractItemTab() As Boolean?
      Get
        Return _IsServiceContractItemTab
      End Get
      Set(value As Boolean?)
        _IsServiceContractItemTab = value
        If value Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property

    Private _ModelGroupItem_ModelGroupID As Integer? = Nothing
    Public Property ModelGroupItem_ModelGroupID() As Integer?
      Get
        Return _ModelGroupItem_ModelGroupID
      End Get
      Set(value As Integer?)
        ' A model group id is the only value that also marks a visible filter: setting it to 5
        ' raises both flags, while setting ServiceContractID to 5 raises only HasSpawnCallValue.
        _ModelGroupItem_ModelGroupID = value
        If value IsNot Nothing Then
          Me.HasSpawnCallValue = True
        End If
        If value IsNot Nothing Then
          Me.HasVisibleFilterSpawnCallValue = True
        End If
      End Set
    End Property

    Private _ServiceContractID As Integer? = Nothing
    Public Property ServiceContractID() As Integer?
      Get
        Return _ServiceContractID
      End Get
      Set(value As Integer?)
        _ServiceContractID = value
        If value IsNot Nothing Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Public setter, so callers may also raise or clear this flag directly, apart from the
    ''' property setters above.
    ''' </summary>
    Public Property HasSpawnCallValue() As Boolean _
      Implements ISpawnParameters.HasSpawnCallValue
      Get
        Return _HasSpawnCallValue
      End Get
      Set(value As Boolean)
        _HasSpawnCallValue = value
      End Set
    End Property

    Public Property HasVisibleFilterSpawnCallValue() As Boolean _
    Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
      Get
        Return _HasVisibleFilterSpawnCallValue
      End Get
      Set(value As Boolean)
        _HasVisibleFilterSpawnCallValue = value
      End Set
    End Property
  End Class


End Namespace
