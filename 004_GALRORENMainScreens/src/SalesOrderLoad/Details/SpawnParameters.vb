' Parameters passed when the sales order load details screen is spawned; assigning a load ID with
' a value also raises HasSpawnCallValue.
Namespace SalesOrderLoad.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderLoadID As Int32? = Nothing
    Public Property SalesOrderLoadID As Int32?
        Get
            Return _SalesOrderLoadID
        End Get
        Set(value As Int32?)
            _SalesOrderLoadID = value
            ' Assigning Nothing leaves HasSpawnCallValue unchanged; this setter never resets it to
            ' False.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
