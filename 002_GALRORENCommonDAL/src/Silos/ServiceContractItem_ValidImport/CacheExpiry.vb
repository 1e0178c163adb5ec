' Declares CacheExpiry in this namespace as a class with no members.
Namespace Silos.ServiceContractItem_ValidImport

	Public Class CacheExpiry

	End Class

End Namespace
