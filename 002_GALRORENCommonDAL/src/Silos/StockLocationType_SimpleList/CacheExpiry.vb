' Declares an empty cache expiry class for the stock location type list.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.StockLocationType_SimpleList

Namespace Silos.StockLocationType_SimpleList

    Public Class CacheExpiry

    End Class

End Namespace
