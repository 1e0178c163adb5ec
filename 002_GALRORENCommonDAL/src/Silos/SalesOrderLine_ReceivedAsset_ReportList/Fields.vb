' Defines the result column names for SalesOrderLine_ReceivedAsset_ReportList as public string
' fields, each holding its own name.
Namespace Silos.SalesOrderLine_ReceivedAsset_ReportList
Public Module Fields
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
    Public TOTALREPATRIATIONASSETCOUNT As String = "TOTALREPATRIATIONASSETCOUNT"
End Module
End Namespace
