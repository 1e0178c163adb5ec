' Column names of the report rows, held as public strings for indexing DataRows by name.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_ProcessingComplete_ReportList
Public Module Fields

    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"

End Module
End Namespace
