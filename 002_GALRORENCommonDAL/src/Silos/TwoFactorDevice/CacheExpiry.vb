' Declares an empty CacheExpiry class in the two-factor device namespace.
Namespace Silos.TwoFactorDevice


Public Class CacheExpiry
End Class


End Namespace
