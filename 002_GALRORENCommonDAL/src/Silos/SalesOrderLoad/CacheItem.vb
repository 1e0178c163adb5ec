' Holds an optional sales order load ID as a cache key. It turns that ID into the single input
' parameter used to query the load, and LinqParameters hands back a separate list holding the same
' parameter.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLoad
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property SalesOrderLoadID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim arrParameters As New List(Of SqlParameter)
            arrParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLoadID))
            Return arrParameters
        End Get
    End Property
    ''' <summary>
    ''' Each read builds a new list from SQLParameters, so adding to the returned list does not
    ''' change the list that SQLParameters returns.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim arrParameters As New List(Of SqlParameter)
            arrParameters.AddRange(SQLParameters)
            Return arrParameters
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(SalesOrderLoadID As Integer?)
        Me.SalesOrderLoadID = SalesOrderLoadID
    End Sub
End Class
End Namespace
