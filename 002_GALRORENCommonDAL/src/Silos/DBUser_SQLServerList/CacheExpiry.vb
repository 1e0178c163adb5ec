Namespace Silos.DBUser_SQLServerList
    ''' <summary>
    ''' Declares no members. DBUser_SqlLoginAgentPassword.CacheExpiry clears this silo's cache.
    ''' </summary>
    Public Class CacheExpiry
    End Class
End Namespace
