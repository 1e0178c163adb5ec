' Declares the CacheExpiry class for this namespace; it has no members.
Namespace Silos.DispatchOrderAssetType_List

Public Class CacheExpiry
End Class

End Namespace
