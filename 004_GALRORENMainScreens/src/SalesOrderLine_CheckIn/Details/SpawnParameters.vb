Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_CheckIn.Details
Public Class SpawnParameters
    Implements ISpawnParameters
    ''' <summary>
    ''' Both flags start False and are raised only by the DeliveryPalletStockLocationName setter, so
    ''' a fresh instance reports no spawn values.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    ''' <summary>
    ''' The backing field starts as Nothing, matching the flags' False start, so reading the
    ''' property before any assignment returns Nothing.
    ''' </summary>
    Private _DeliveryPalletStockLocationName As String = Nothing
    Public Property DeliveryPalletStockLocationName As String
        Get
            Return _DeliveryPalletStockLocationName
        End Get
        Set(value As String)
            ' The value is stored unconditionally, so the getter returns the last assigned value
            ' even after the flags are set.
            _DeliveryPalletStockLocationName = value
            ' Any non-Nothing value sets both flags. Assigning Nothing later stores Nothing but
            ' leaves flags already True unchanged.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
