' Declares an empty public class alongside API, with no state or behaviour.
Namespace Silos.SalesOrderLine_MissingFileRefID
Public Class CacheExpiry

End Class
End Namespace
