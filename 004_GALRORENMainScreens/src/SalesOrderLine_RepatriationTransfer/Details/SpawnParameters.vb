' Carries optional IDs that a caller can hand to the details screen when opening it, plus two
' ISpawnParameters flags that report whether any were supplied. Each ID setter stores the value
' and sets HasSpawnCallValue when the value is not Nothing. The four filter IDs also set
' HasVisibleFilterSpawnCallValue, while SalesOrderID does not. The setters only ever set the flags
' to True, so assigning Nothing afterwards leaves them as they were.
Namespace SalesOrderLine_RepatriationTransfer.Details


Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


    ''' <summary>
    ''' False until some ID setter receives a value other than Nothing. For example, setting only
    ''' SalesOrderID = 5 makes this True and leaves HasVisibleFilterSpawnCallValue False.
    ''' </summary>
    Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Set by ConsignmentClientID, FilterAssetStatusID, LocationID or OwnerClientID, but never by
    ''' SalesOrderID.
    ''' </summary>
    Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ConsignmentClientID As Integer? = Nothing
    Property ConsignmentClientID As Integer?
        Get
            Return _ConsignmentClientID
        End Get
        Set(value As Integer?)
            _ConsignmentClientID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If

            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _FilterAssetStatusID As Integer? = Nothing
    Property FilterAssetStatusID As Integer?
        Get
            Return _FilterAssetStatusID
        End Get
        Set(value As Integer?)
            _FilterAssetStatusID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If

            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _LocationID As Integer? = Nothing
    Property LocationID As Integer?
        Get
            Return _LocationID
        End Get
        Set(value As Integer?)
            _LocationID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If

            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _OwnerClientID As Integer? = Nothing
    Property OwnerClientID As Integer?
        Get
            Return _OwnerClientID
        End Get
        Set(value As Integer?)
            _OwnerClientID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If

            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' SalesOrderID marks the call as a spawn call without counting as a visible filter value.
    ''' </summary>
    Private _SalesOrderID As Integer? = Nothing
    Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
