' Holds one cached result of the processing-complete report together with the SalesOrderID that
' keys it. The API compares that ID when looking up the cache, and SQLParameters turns it into the
' stored procedure's only parameter, passing Nothing through when no order was given.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient


Namespace Silos.SalesOrderLine_ProcessingComplete_ReportList
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property SalesOrderID As Integer? = Nothing


    ''' <summary>
    ''' Return List of sql parameters (Excluding Top Rows/GetData params) 
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
        'needed for deserialization
    End Sub


    Public Sub New(ByVal SalesOrderID? As Integer)
        Me.SalesOrderID = SalesOrderID
    End Sub

End Class
End Namespace
