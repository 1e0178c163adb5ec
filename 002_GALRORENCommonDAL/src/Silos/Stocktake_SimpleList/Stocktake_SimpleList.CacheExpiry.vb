' A class with no state or behaviour beyond a parameterless constructor.
Namespace Silos.Stocktake_SimpleList
Public Class CacheExpiry

    Public Sub New()

    End Sub

End Class
End Namespace
