' Carries optional start-up values for the movement list screen through the ISpawnParameters
' interface. Assigning a non-null ChargeableDispatchOrderID or MovementTypeID also raises both
' flags, which report that a spawn value and a visible filter value are present.
Namespace Movement.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Private _HasSpawnCallValue As Boolean = False
    Private _HasVisibleFilterSpawnCallValue As Boolean = False

    Private _ChargeableDispatchOrderID As Integer? = Nothing
    ''' <summary>
    ''' The ID setters can only turn this flag on. Assigning Nothing leaves it unchanged, so it
    ''' falls back to False only through a direct assignment.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
        Get
            Return _HasSpawnCallValue
        End Get
    End Property
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
    End Property

    ''' <summary>
    ''' Example: setting this to 42 stores 42 and sets both flags True. Setting it to Nothing
    ''' afterwards clears the value, but both flags stay True.
    ''' </summary>
    Public Property ChargeableDispatchOrderID As Integer?
        Set(value As Integer?)
            _ChargeableDispatchOrderID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
        Get
            Return _ChargeableDispatchOrderID
        End Get
    End Property

    Private _MovementTypeID As Integer? = Nothing
    ''' <summary>
    ''' Behaves like ChargeableDispatchOrderID: any non-null value raises both flags, and Nothing
    ''' never lowers them.
    ''' </summary>
    Public Property MovementTypeID As Integer?
        Set(value As Integer?)
            _MovementTypeID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
        Get
            Return _MovementTypeID
        End Get
    End Property
End Class
End Namespace
