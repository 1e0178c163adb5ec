' Declares an empty class with no members in this namespace.
Namespace Silos.StockLocation_DispatchPalletList

Public Class CacheExpiry
	
End Class

End Namespace
