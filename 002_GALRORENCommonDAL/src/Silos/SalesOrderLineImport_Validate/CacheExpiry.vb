' Clears nothing, so a validate run leaves every cached list untouched.
Namespace Silos.SalesOrderLineImport_Validate
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub
End Class
End Namespace
