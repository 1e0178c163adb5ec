' Carries optional sales order and line IDs, and turns HasSpawnCallValue on as soon as either ID
' is given a value.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Neither ID setter changes this flag, so it stays False unless a caller sets it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderID As Integer? = Nothing
    Public Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            ' Assigning Nothing leaves the flag as it is, so once True it stays True even if both
            ' IDs are cleared later.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _SalesOrderLineID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer?
        Get
            Return _SalesOrderLineID
        End Get
        Set(value As Integer?)
            _SalesOrderLineID = value
            ' Either ID on its own is enough to set the flag.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
