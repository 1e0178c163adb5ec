' Field-name strings for this report's data. Each value is the same text as its member name.
Namespace Silos.SalesOrderLine_FailedNonWarranty_ReportList
Public Module Fields
  Public ASSETTYPENAME As String = "ASSETTYPENAME"
  Public SALESORDERID As String = "SALESORDERID"
  Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
End Module
End Namespace
