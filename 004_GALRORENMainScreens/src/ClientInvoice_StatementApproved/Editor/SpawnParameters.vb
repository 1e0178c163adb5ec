Namespace ClientInvoice_StatementApproved.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Starts False; within this class only the ClientInvoiceID setter turns it on, so it shows
    ''' whether an ID was ever supplied.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No member of this class sets this flag, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Nullable, so an invoice ID of 0 still counts as supplied and raises the flag.
    ''' </summary>
    Private _ClientInvoiceID As Int32? = Nothing

    Public Property ClientInvoiceID As Int32?
        Set(value As Int32?)
            Me._ClientInvoiceID = value
            ' Only a value sets the flag. Assigning Nothing later does not reset HasSpawnCallValue
            ' to False.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
        Get
            Return Me._ClientInvoiceID
        End Get
    End Property
End Class
End Namespace
