' Carries optional values supplied when the screen is opened, and uses two flags to record that a
' value was supplied. A non-null ConsignmentClientID turns on both flags, while a non-null
' DispatchOrderID turns on only HasSpawnCallValue.
Namespace SalesOrderLine_UndoDispatchApproval.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()

    End Sub

    ''' <summary>
    ''' These flags only ever go from False to True. Later setting a property back to Nothing leaves
    ''' them True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ConsignmentClientID As Integer? = Nothing

    Public Property ConsignmentClientID As Integer?
        Get
            Return Me._ConsignmentClientID
        End Get
        Set(ByVal Value As Integer?)
            Me._ConsignmentClientID = Value

            If Value.HasValue Then
                HasSpawnCallValue = True
            End If

            ' Only the client value marks a visible filter value.
            If Value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _DispatchOrderID As Integer? = Nothing

    ''' <summary>
    ''' Unlike ConsignmentClientID, this leaves HasVisibleFilterSpawnCallValue unchanged.
    ''' </summary>
    Public Property DispatchOrderID As Integer?
        Get
            Return Me._DispatchOrderID
        End Get
        Set(ByVal Value As Integer?)
            Me._DispatchOrderID = Value

            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class

End Namespace
