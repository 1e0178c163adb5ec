Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_FailedInWarranty_ReportList
''' <summary>
''' SalesOrderLine_FailedInWarranty_ReportList Cache Item.
''' </summary>
''' <remarks></remarks>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Public Properties"
    ''' <summary>
    ''' Nothing is sent to the stored procedure as the value. Cache lookup reuses a set only when
    ''' this field matches under ExactMatch.
    ''' </summary>
    Public Property SalesOrderID As Integer?
#End Region

#Region "Public Methods/Functions"
    '''<summary>
    ''' The set of SQL 'where clause' parameters used when querying the database.
    ''' Note: Try to avoid using nullable type values.
    ''' Nullable values can mess with indexes and severely affect performance.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list with new SqlParameter objects is built on every read, so each command
            ' gets instances that belong to no other collection.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
                }
        End Get
    End Property

    ''' <summary>
    ''' Returns the full list of parameters passed through to the 'ApplyLinq' function.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            '-----------------------------------------------------------------------------------------------
            'If the data stored in the DAL cache is a subset of a rootDataSet(because the search was
            'refined on a Client or Server information object) then specify each of the parameter that could have been
            'used to refine the search...
            '-----------------------------------------------------------------------------------------------
            parameters.AddRange(SQLParameters)
            ' This holds the same single parameter as SQLParameters, because this report defines
            ' no ApplyLinq filtering.
            Return parameters
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub
#End Region

End Class
End Namespace
