' A cache entry for one sales order line lookup, keyed by a nullable line ID. That ID becomes the
' stored procedure's only input parameter, and the filtering parameter list is a copy of the same
' list.
Namespace Silos.SalesOrderLine
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property SalesOrderLineID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' A new list is built on each read, so adding to or removing from a returned list does
            ' not change what later reads return.
            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            ' Check GALROREN.Common.DAL.Helpers.ParameterHelper for clues
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            ' This copies exactly the SQL parameters, so any filtering uses the same single ID as
            ' the database query.
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(SalesOrderLineID As Integer?)
        Me.SalesOrderLineID = SalesOrderLineID
    End Sub

End Class
End Namespace
