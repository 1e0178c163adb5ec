' Carries an optional client invoice query ID for spawning the details screen, and sets
' HasSpawnCallValue once a real ID is assigned.
Imports RalnoRo.WinForms.Interfaces
Namespace ClientInvoiceQuery.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientInvoiceQueryID As Integer? = Nothing
    Public Property ClientInvoiceQueryID() As Integer?
        Get
            Return _ClientInvoiceQueryID
        End Get
        Set(ByVal value As Integer?)
            _ClientInvoiceQueryID = value
            ' The flag is only ever raised here, so assigning Nothing after an ID leaves
            ' HasSpawnCallValue True.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property


End Class
End Namespace
