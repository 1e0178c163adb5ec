' Column name keys for the load status rows: the identifier and the name.
Namespace Silos.SalesOrderLoadStatus
Public Module Fields
    Public SALESORDERLOADSTATUSID As String = "SALESORDERLOADSTATUSID"
    Public SALESORDERLOADSTATUSNAME As String = "SALESORDERLOADSTATUSNAME"

End Module
End Namespace
