' Declares an empty CacheExpiry class for the destruction list silo.
Namespace Silos.SalesOrderLine_OperativeDestructionList

	Public Class CacheExpiry

	End Class

End Namespace
