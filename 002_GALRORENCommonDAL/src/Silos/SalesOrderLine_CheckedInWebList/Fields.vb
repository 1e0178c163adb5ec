' Names the checked-in web list's result columns as string fields, so row lookups share one
' spelling for each column.
Namespace Silos.SalesOrderLine_CheckedInWebList
Public Module Fields
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public DELIVERYPALLETSTOCKLOCATIONNAME As String = "DELIVERYPALLETSTOCKLOCATIONNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WEBUID As String = "WEBUID"
End Module
End Namespace
