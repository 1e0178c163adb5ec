Namespace Silos.ForeignAssetActionImport_Validate
''' <summary>
''' due to process related properties having been set after successful execution of one or more processes
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears nothing, so validating leaves every cached list in place.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

    End Sub

End Class
End Namespace
