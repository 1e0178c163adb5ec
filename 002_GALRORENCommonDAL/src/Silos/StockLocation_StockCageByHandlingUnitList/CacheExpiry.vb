Namespace Silos.StockLocation_StockCageByHandlingUnitList
''' <summary>
''' Declares no members. API.Get checks expiry against each item's ExpiryDateTime.
''' </summary>
Public Class CacheExpiry


End Class
End Namespace
