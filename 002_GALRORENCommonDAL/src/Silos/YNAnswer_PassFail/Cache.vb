' Declares the YNAnswer_PassFail cache item and the column-name constants for its rows.
' CacheExpiry has no members.
Namespace Silos.YNAnswer_PassFail


Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Returns a newly created empty list on every read, so the procedure gets no parameters.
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
    Public YNANSWERID As String = "YNANSWERID"
    Public YNANSWERNAME As String = "YNANSWERNAME"
End Module

End Namespace
