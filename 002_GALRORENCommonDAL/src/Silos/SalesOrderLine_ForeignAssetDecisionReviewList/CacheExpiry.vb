' Declares an empty CacheExpiry class with no members or behaviour.
Namespace Silos.SalesOrderLine_ForeignAssetDecisionReviewList
Public Class CacheExpiry

End Class
End Namespace
