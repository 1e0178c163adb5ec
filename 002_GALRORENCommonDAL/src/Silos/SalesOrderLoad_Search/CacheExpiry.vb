' Declares an empty CacheExpiry class in this namespace, with no members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLoad_Search
  Public Class CacheExpiry

  End Class
End Namespace
