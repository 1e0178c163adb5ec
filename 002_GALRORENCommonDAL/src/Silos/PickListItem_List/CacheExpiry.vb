' Declares an empty class; no expiry work is defined for this list silo.
Namespace Silos.PickListItem_List
	Public Class CacheExpiry
	End Class
End Namespace
