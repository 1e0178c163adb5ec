' Declares an empty public class in this namespace, with no members.
Namespace Silos.SalesOrderLine_ForeignAssetConfirmedList
Public Class CacheExpiry
End Class
End Namespace
