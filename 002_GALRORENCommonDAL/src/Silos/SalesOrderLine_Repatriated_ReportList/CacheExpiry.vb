' Declares CacheExpiry, a class with no members of its own.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_Repatriated_ReportList

    Public Class CacheExpiry


    End Class

End Namespace
