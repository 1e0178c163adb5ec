' Upper-case column name constants for client invoice query file rows, each string equal to its
' member name.
Namespace Silos.ClientInvoiceQueryFile
Public Module Fields
    Public CLIENTINVOICEQUERYFILEID As String = "CLIENTINVOICEQUERYFILEID"
    Public CLIENTINVOICEQUERYID As String = "CLIENTINVOICEQUERYID"
    Public FILEREFID As String = "FILEREFID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
End Module
End Namespace
