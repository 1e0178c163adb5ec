' Adds the single SalesOrderID search value to the framework cache item. The API's Get compares
' SalesOrderID to reuse cached rows, and copies SQLParameters into Parameters before it runs the
' stored procedure.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DispatchApproved_ReportList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Builds a new list on every read; a Nothing SalesOrderID still yields one entry.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into yet another list, which holds the same single entry.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parms As New List(Of SqlParameter)
            parms.AddRange(SQLParameters)
            Return parms
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub
End Class
End Namespace
