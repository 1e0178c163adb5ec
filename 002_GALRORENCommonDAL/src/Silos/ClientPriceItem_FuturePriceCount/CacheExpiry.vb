' Declares an empty class here; it has no members or behaviour.
Namespace Silos.ClientPriceItem_FuturePriceCount
Public Class CacheExpiry
End Class
End Namespace
