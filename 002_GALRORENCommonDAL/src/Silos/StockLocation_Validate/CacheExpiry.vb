' Declares this silo's CacheExpiry class, which has no members.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_Validate
Public Class CacheExpiry

End Class
End Namespace
