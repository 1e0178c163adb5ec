' Names the web list result columns as public string fields; ApplyLinq in this namespace reads
' CLIENTID to keep only rows for allowed clients.
Namespace Silos.ClientInvoiceFile_WebList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEFILEID As String = "CLIENTINVOICEFILEID"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public FILEREFID As String = "FILEREFID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public FILESUBTYPENAME As String = "FILESUBTYPENAME"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
End Module
End Namespace
