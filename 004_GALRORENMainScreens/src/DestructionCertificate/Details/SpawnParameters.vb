Namespace DestructionCertificate.Details
''' <summary>
''' Opens the destruction certificate details for one certificate. This file was missing from the
''' screen; it is written from its callers (DestructionCertificate.List, ClientInvoiceLine.List,
''' this screen's DataBinder) and follows SalesOrderLoad.Details.SpawnParameters.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DestructionCertificateID As Int32? = Nothing
    Public Property DestructionCertificateID As Int32?
        Get
            Return _DestructionCertificateID
        End Get
        Set(value As Int32?)
            _DestructionCertificateID = value
            ' Only a real ID sets the flag; nothing here resets it.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
