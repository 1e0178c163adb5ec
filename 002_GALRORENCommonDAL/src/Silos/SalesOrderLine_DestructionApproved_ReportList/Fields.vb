' Column names of the report list rows, used as DataTable keys, for example by ApplyLinq for the
' two flag columns.
Namespace Silos.SalesOrderLine_DestructionApproved_ReportList
  Public Module Fields
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public ISDISPOSAL As String = "ISDISPOSAL"
    Public ISTRIAGEREFURBISHMENT As String = "ISTRIAGEREFURBISHMENT"
    Public SALESORDERID As String = "SALESORDERID"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
  End Module

End Namespace
