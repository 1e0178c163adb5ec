' Holds the validate API's cache-expiry hook, which performs no work.
Imports GALROREN.Common.Helpers

Namespace Silos.UndoDispatchApprovalImport_Validate
	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()
		End Sub

	End Class
End Namespace
