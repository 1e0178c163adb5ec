' Declares an empty CacheExpiry class whose only member is a parameterless constructor.
Namespace Silos.AssetPreCheckIn_List
Public Class CacheExpiry

  Public Sub New()

  End Sub

End Class
End Namespace
