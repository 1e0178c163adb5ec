' Column-name constants for the report rows, each string equal to its own name.
Namespace Silos.SalesOrderLine_FailedUnknownWarranty_ReportList
Public Module Fields
Public ASSETTYPENAME As String = "ASSETTYPENAME"
Public SALESORDERID As String = "SALESORDERID"
Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
End Module
End Namespace
