' Declares an empty CacheExpiry class for Client_List.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client_List
Public Class CacheExpiry

End Class
End Namespace
