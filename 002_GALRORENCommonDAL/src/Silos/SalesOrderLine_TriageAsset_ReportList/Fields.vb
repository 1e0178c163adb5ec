' Gives the triage-asset report's result column names as public module-level string fields.
Namespace Silos.SalesOrderLine_TriageAsset_ReportList
    Public Module Fields
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
	End Module
End Namespace
