' An empty class in this silo's namespace that declares no members.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ProcessingSearch
Public Class CacheExpiry

End Class
End Namespace
