' Declares an empty CacheExpiry class in the AssetStorage_List namespace.
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.AssetStorage_List
Public Class CacheExpiry

End Class
End Namespace
