' Carries the invoice and query IDs given when the editor is opened. Setting either ID to a value
' marks the parameters as having a spawn value.
Namespace ClientInvoiceQuery.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' The constructor resets both flags to False, the same as their initializers.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientInvoiceID As Integer? = Nothing
    Public Property ClientInvoiceID As Integer?
        Get
            Return _ClientInvoiceID
        End Get
        Set(value As Integer?)
            _ClientInvoiceID = value
            ' A Nothing value leaves the flag unchanged, so once either ID has been set the flag
            ' stays True.
            If _ClientInvoiceID.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _ClientInvoiceQueryID As Integer? = Nothing
    Public Property ClientInvoiceQueryID As Integer?
        Get
            Return _ClientInvoiceQueryID
        End Get
        Set(value As Integer?)
            _ClientInvoiceQueryID = value
            If _ClientInvoiceQueryID.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
