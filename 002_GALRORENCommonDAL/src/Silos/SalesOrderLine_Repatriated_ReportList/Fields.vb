' Holds the column names of the report result as public upper-case string fields.
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.SalesOrderLine_Repatriated_ReportList
    Public Module Fields
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
    End Module

End Namespace
