Namespace Silos.RevokeAndGrant
    Public Class CacheExpiry

#Region "Methods"

        ''' <summary>Expires any cache related to this process.</summary>
        Public Shared Sub ExpireProcessRelatedCache()

        End Sub

#End Region

    End Class
End Namespace
