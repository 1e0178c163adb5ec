Namespace Silos.AssetServiceItem_List
    ''' <summary>
    ''' Empty: running this silo's query clears no other cache.
    ''' </summary>
    Public Class CacheExpiry
        ' THIS FILE HAS BEEN GENERATED - DO NOT MODIFY!
    End Class
End Namespace
