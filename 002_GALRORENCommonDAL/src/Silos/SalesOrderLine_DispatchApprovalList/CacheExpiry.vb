' Declares an empty class with no members or behaviour.
Namespace Silos.SalesOrderLine_DispatchApprovalList

    Public Class CacheExpiry

    End Class

End Namespace
