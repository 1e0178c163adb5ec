' Column-name strings for dispatch order stock location results, each holding its own name.
Imports GALROREN.Common

Namespace Silos.PickListItem_DispatchOrderStockLocation
	Public Module Fields
		Public ITEMSTOCKLOCATIONNAME As String = "ITEMSTOCKLOCATIONNAME"
		Public ALLDISPATCHORDERASSETCOUNT As String = "ALLDISPATCHORDERASSETCOUNT"
	End Module
End Namespace
