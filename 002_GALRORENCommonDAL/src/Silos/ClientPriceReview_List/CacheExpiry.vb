' Declares an empty class with no members in this silo.
Namespace Silos.ClientPriceReview_List
Public Class CacheExpiry

End Class
End Namespace
