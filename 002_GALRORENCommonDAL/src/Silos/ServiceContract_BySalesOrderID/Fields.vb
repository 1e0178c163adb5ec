' Column-name strings for this procedure's result set; ApplyLinq uses ASSETTYPEID as its filter
' column.
Namespace Silos.ServiceContract_BySalesOrderID
Public Module Fields
  Public ASSETTYPEID As String = "ASSETTYPEID"
  Public SALESORDERID As String = "SALESORDERID"
  Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
  Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
  Public ASSETMODELID As String = "ASSETMODELID"
End Module
End Namespace
