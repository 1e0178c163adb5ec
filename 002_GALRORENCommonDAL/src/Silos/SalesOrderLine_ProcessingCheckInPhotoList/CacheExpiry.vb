' Declares an empty class with no members or behavior.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ProcessingCheckInPhotoList
Public Class CacheExpiry

End Class
End Namespace
