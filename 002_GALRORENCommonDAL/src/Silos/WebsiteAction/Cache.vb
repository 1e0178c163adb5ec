' Defines the item that the WebsiteAction API caches and the column-name constants for its rows.
' CacheExpiry has no members.
Namespace Silos.WebsiteAction


Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Builds a new empty list on every read, so API.Get calls its stored procedure with no
    ''' parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Return result
        End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
End Class


Public Module Fields
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"
End Module

End Namespace
