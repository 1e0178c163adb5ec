' Cache entry for the timeout-list query. SQLParameters always returns a new empty list, and
' LinqParameters copies it, so no parameters are ever sent.
Namespace Silos.ErrorLog_SQLTimeoutList
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter)
        End Get
    End Property
    ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
End Class
End Namespace
