' Declares an empty public class for this cache; it has no members.
Namespace Silos.Address_BySalesOrderID

  Public Class CacheExpiry

  End Class

End Namespace
