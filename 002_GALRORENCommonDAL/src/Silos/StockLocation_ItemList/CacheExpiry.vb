' Declares an empty class that has only a parameterless constructor.
Namespace Silos.StockLocation_ItemList
Public Class CacheExpiry

    Public Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
