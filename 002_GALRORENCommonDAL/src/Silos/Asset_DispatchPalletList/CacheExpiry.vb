' Declares an empty CacheExpiry class in the pallet-list silo namespace.
Namespace Silos.Asset_DispatchPalletList
Public Class CacheExpiry

End Class
End Namespace
