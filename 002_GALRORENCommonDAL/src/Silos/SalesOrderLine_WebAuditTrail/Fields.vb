' Column names of the audit trail result set, used as keys when reading DataRow fields. VB name
' lookup ignores case, so CacheItem's Fields.ClientID and Fields.SalesOrderLineID resolve to
' CLIENTID and SALESORDERLINEID here.
Namespace Silos.SalesOrderLine_WebAuditTrail
Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public AUDITDATETIME As String = "AUDITDATETIME"
    Public AUDITNAME As String = "AUDITNAME"
    Public CLIENTID As String = "CLIENTID"
    Public DESTROYEDDATE As String = "DESTROYEDDATE"
    Public DESTRUCTIONCERTIFICATENOTEXT As String = "DESTRUCTIONCERTIFICATENOTEXT"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
    Public FILEREFID As String = "FILEREFID"
    Public HASDESTRUCTIONCERTIFICATEID As String = "HASDESTRUCTIONCERTIFICATEID"
    Public HASFILE As String = "HASFILE"
    Public NOTES As String = "NOTES"
    Public SALESORDERLINEFILEID As String = "SALESORDERLINEFILEID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"

End Module
End Namespace
