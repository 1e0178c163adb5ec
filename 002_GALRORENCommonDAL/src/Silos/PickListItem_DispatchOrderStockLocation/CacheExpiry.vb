' An empty class: this silo defines no cache expiry actions.
Namespace Silos.PickListItem_DispatchOrderStockLocation
	Public Class CacheExpiry
	End Class
End Namespace
