' Holds three string keys for this report, each equal to its member name.
Namespace Silos.SalesOrderLine_Dispatched_ReportList
Public Module Fields
    Public SALESORDERID As String = "SALESORDERID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
End Module
End Namespace
