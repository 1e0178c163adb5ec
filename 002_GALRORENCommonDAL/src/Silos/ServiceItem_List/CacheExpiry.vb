' Declares a cache-expiry class for this list silo; it has no members.
Imports GALROREN.Common.DAL.Silos

Namespace Silos.ServiceItem_List

	Public Class CacheExpiry

	End Class

End Namespace
