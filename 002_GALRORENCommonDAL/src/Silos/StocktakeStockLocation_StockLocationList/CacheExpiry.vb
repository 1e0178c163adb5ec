' Declares an empty class with only a parameterless constructor and no other members.
Namespace Silos.StocktakeStockLocation_StockLocationList
    Public Class CacheExpiry

        Public Sub New()

        End Sub

    End Class
End Namespace
