' Declares an empty public class for this cache; it has no members.
Namespace Silos.Address_ByDispatchOrderID

  Public Class CacheExpiry

  End Class

End Namespace
