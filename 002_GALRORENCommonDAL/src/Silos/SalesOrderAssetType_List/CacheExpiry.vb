' Declares an empty CacheExpiry class for this silo, with no members.
Namespace Silos.SalesOrderAssetType_List

  Public Class CacheExpiry

  End Class

End Namespace
