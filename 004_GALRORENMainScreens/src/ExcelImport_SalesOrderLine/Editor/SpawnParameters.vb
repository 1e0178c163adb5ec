' Carries the sales order a screen is opened for; assigning a non-null order ID also flags that a
' spawn value was passed.
Imports RalnoRo.WinForms.Interfaces

Namespace ExcelImport_SalesOrderLine.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderID As Integer? = Nothing

    Public Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value

            ' Assigning Nothing later does not reset the flag, so once it is true it stays true.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
