' Column names expected in the result table of the SalesOrderLine_LastCheckedIn query.
Namespace Silos.SalesOrderLine_LastCheckedIn
Public Module Fields
    Public HASCOMPLETEASSETSERVICEITEM As String = "HASCOMPLETEASSETSERVICEITEM"
    Public ISTRIAGECHECKINANDPROCESS As String = "ISTRIAGECHECKINANDPROCESS"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
End Module
End Namespace
