' Extends the framework CacheItem with an optional SalesOrderID filter and turns it into the
' stored procedure's only parameter. The silo API makes one per Get call and matches cached items
' by SalesOrderID.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Silos.SalesOrderLine_FailedNonWarranty_ReportList
Public Class CacheItem
    Inherits DAL.Framework.CacheItem


    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Builds a new list and a new SqlParameter on every read, so each command gets its own
    ''' parameter object. A null SalesOrderID is passed to ParameterHelper as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
                {
                     ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
                   }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single SalesOrderID parameter as SQLParameters, in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim pList As New List(Of SqlParameter)
            pList.AddRange(SQLParameters)

            Return pList
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub

End Class
End Namespace
