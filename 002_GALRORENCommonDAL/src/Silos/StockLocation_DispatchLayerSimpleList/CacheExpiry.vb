' Declares an empty public class in this namespace, with no members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_DispatchLayerSimpleList
  Public Class CacheExpiry
  End Class
End Namespace
