Namespace Config

    ''' <summary>
    ''' Names of the blob containers that screens upload files to (BlobStorageHelper's containerName).
    ''' </summary>
    Public NotInheritable Class AzureContainer

        Public Const InvoicingDocuments As String = "invoicingdocuments"

    End Class

End Namespace
