' Declares an empty class for this silo, with no members.
Namespace Silos.StockLocation_ItemReportList

    Public Class CacheExpiry

    End Class

End Namespace
