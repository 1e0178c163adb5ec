Namespace Silos

    ''' <summary>
    ''' Declares no members. Expiry is read from each cached item's ExpiryDateTime.
    ''' </summary>
    Public Class CacheExpiry
    End Class

End Namespace
