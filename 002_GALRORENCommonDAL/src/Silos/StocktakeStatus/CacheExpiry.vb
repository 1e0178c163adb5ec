' Declares an empty CacheExpiry class in the StocktakeStatus namespace.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StocktakeStatus
Public Class CacheExpiry

End Class
End Namespace
