' Hooks API calls after every save and delete attempt; both bodies are empty.
Namespace Silos.DBWebCacheExpiry

    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()

        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()

        End Sub

    End Class

End Namespace
