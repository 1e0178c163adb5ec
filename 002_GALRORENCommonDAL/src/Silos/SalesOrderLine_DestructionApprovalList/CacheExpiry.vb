' Declares an empty CacheExpiry class in this namespace.
Namespace Silos.SalesOrderLine_DestructionApprovalList
Public Class CacheExpiry
#Region " Private Variables "
#End Region

End Class
End Namespace
