' Provides the cache-expiry hook that validation calls; its body clears nothing.
Namespace Silos.StocktakeAssetAuditImport_Validate
Public Class CacheExpiry
	Public Shared Sub ExpireProcessRelatedCache()

	End Sub
End Class
End Namespace
