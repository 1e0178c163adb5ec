' Declares a cache-expiry class for pick list status that has no members.
Namespace Silos.PickListStatus

  Public Class CacheExpiry

  End Class

End Namespace
