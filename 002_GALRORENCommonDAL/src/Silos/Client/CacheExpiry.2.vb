Namespace Silos.Client

  ''' <summary>
  ''' Has no members; expiry is checked through ExpiryDateTime on each CacheItem.
  ''' </summary>
  Public Class CacheExpiry

  End Class

End Namespace
