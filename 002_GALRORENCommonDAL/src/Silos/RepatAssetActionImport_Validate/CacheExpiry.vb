Namespace Silos.RepatAssetActionImport_Validate

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears nothing, so validating leaves every cache as it is.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' use this method to expire cache items related to the PROCESS procs

            ' any cache expiry code goes here...

        End Sub

    End Class

End Namespace
