' Holds an empty CacheExpiry class with no members or behaviour.
Namespace Silos.PickListItemStatus

	Public Class CacheExpiry

	End Class

End Namespace
