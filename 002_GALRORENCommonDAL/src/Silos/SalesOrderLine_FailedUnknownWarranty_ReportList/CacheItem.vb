' Holds one nullable SalesOrderID filter for a cached report query and turns it into
' stored-procedure parameters; each read of SQLParameters or LinqParameters builds new
' SqlParameter objects.
Imports Microsoft.Data.SqlClient
Namespace Silos.SalesOrderLine_FailedUnknownWarranty_ReportList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property SalesOrderID As Integer?
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}
        End Get
    End Property
    ''' <summary>
    ''' Gives callers their own list of fresh parameters, never ones already attached to a command.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub
    Public Sub New(ByVal SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub
End Class
End Namespace
