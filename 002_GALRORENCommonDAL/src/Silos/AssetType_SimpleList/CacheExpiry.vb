' Declares an empty class for this silo; it has no members.
Imports GALROREN.Common.DAL.Silos.usp

Namespace Silos.AssetType_SimpleList

Public Class CacheExpiry

End Class

End Namespace
