' Declares an empty class with no members in this entity's namespace.
Namespace Silos.SalesOrderLine_ConveyorList
  Public Class CacheExpiry
  End Class
End Namespace
