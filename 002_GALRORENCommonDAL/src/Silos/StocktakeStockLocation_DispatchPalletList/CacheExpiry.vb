' Declares CacheExpiry for this list; the class has no members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StocktakeStockLocation_DispatchPalletList
    Public Class CacheExpiry

    End Class
End Namespace
