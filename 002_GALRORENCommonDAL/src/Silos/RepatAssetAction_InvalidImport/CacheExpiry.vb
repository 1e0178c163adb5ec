' Declares an empty CacheExpiry class for this silo, with no members.
Namespace Silos.RepatAssetAction_InvalidImport
	Public Class CacheExpiry

	End Class

End Namespace
