' Column-name constants that ApplyLinq uses to read CLIENTID, ASSETID and SALESORDERLINEID from
' the cached rows.
Namespace Silos.SalesOrderLine_SimpleList
Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public CLIENTID As String = "CLIENTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINETEXT As String = "SALESORDERLINETEXT"
    Public ISINSTOCK As String = "ISINSTOCK"
End Module
End Namespace
