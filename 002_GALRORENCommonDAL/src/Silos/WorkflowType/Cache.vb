' Holds the WorkflowType cache item used by its API and the constants naming the columns of its
' rows. CacheExpiry is an empty class.
Namespace Silos.WorkflowType


Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Returns a fresh empty list on each read, so the stored procedure receives no arguments.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Copies SQLParameters into a new list, so this list is empty as well.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
End Class


Public Module Fields
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public ISCONSIGNMENTASSET As String = "ISCONSIGNMENTASSET"
    Public ISFOREIGNASSET As String = "ISFOREIGNASSET"
    Public ISREPATASSET As String = "ISREPATASSET"
End Module

End Namespace
