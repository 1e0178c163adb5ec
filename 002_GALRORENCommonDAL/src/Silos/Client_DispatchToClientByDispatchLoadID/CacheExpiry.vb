' Declares an empty CacheExpiry class with no state or behaviour.
Namespace Silos.Client_DispatchToClientByDispatchLoadID

  Public Class CacheExpiry

  End Class

End Namespace
