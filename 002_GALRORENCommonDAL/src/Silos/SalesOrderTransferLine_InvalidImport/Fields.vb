' Column-name strings for the rows of the invalid import result; each value equals its own name,
' so callers index DataTable columns by these shared fields.
Namespace Silos.SalesOrderTransferLine_InvalidImport

    Public Module Fields

        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public ERRORMESSAGE As String = "ERRORMESSAGE"
        Public ROWNO As String = "ROWNO"
        Public SALESORDERID As String = "SALESORDERID"
        Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
        Public IMPORTTRANSFERORDERLINEID As String = "IMPORTTRANSFERORDERLINEID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"

    End Module
End Namespace
