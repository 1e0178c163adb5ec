' Declares CacheExpiry with no members, so it expires nothing here.
Namespace Silos.UndoDispatchApproval_ValidImport
	Public Class CacheExpiry

	End Class
End Namespace
