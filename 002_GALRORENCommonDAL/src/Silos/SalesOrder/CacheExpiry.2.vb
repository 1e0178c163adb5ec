Namespace Silos.SalesOrder

  ''' <summary>
  ''' This class declares no members, so it adds no expiry behaviour of its own.
  ''' </summary>
  Public Class CacheExpiry

  End Class

End Namespace
