' Declares an empty class; this status lookup has no related cache clearing.
Namespace Silos.ClientPriceReviewStatus
  Public Class CacheExpiry
  End Class
End Namespace
