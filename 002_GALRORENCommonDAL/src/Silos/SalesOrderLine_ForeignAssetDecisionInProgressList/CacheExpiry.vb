' Declares an empty class with no members in this namespace.
Namespace Silos.SalesOrderLine_ForeignAssetDecisionInProgressList

    Public Class CacheExpiry

    End Class

End Namespace
