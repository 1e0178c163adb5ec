' Declares an empty class with only a parameterless constructor.
Namespace Silos.StocktakeStockLocation_StocktakeItemCount
Public Class CacheExpiry

  Public Sub New()

  End Sub

End Class
End Namespace
